''' <summary>
''' Assembly search and loading
''' </summary>
''' <remarks></remarks>
Friend Class AssemblyScanner

    ''' <summary>
    ''' The constructor is private and every member is Shared, so the class is never instantiated
    ''' and is used only through its static methods.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Check if the specified assembly have the specified attribute
    ''' </summary>
    ''' <param name="vAssembly"></param>
    ''' <param name="vAttribute"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function HasCustomAttribute(ByVal vAssembly As Reflection.Assembly, ByVal vAttribute As String) As Boolean
        ' Starts False, so a Nothing assembly, an empty attribute list, or an exception thrown
        ' before a match all produce False.
        Dim mqSuccess As Boolean = False
        If Not vAssembly Is Nothing Then
            ' Covers reading the attributes and converting each one; an exception here cannot come
            ' after a match, because the loop exits as soon as mqSuccess becomes True.
            Try
                Dim ma As Attribute
                ' The False argument is the inherit flag; only the attributes applied to the
                ' assembly itself are returned.
                Dim maList() As Object = vAssembly.GetCustomAttributes(False)
                ' An assembly with no attributes gives an empty array, and the Length test then
                ' skips the loop, leaving False.
                If Not maList Is Nothing AndAlso maList.Length > 0 Then
                    ' The For Each converts each Object element to Attribute; a failed conversion
                    ' would throw InvalidCastException, which the empty Catch turns into a False
                    ' result.
                    For Each ma In maList
                        ' Unless an attribute type overrides ToString, it returns the attribute
                        ' type's full name. vAttribute must therefore be that full name with the
                        ' same case, for example "System.Reflection.AssemblyTitleAttribute"; a
                        ' short form such as "AssemblyTitle" never matches.
                        If ma.ToString = vAttribute Then
                            mqSuccess = True
                            ' One match is enough, so the remaining attributes are not examined.
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End If
        Return mqSuccess
    End Function

    ''' <summary>
    ''' Load the specified assembly
    ''' </summary>
    ''' <param name="vPath">Full path of the assembly</param>
    ''' <param name="vReadBytes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function LoadAssemblyFromFile(ByVal vPath As String, ByVal vReadBytes As Definitions.AssemblyPathKind) As Reflection.Assembly
        ' Stays Nothing when the file is not a managed image or when a non-fatal error occurs, so
        ' every caller must test the result for Nothing.
        Dim mqAssembly As Reflection.Assembly

        ' Both load paths share this Try, so a failure in either one ends in the same Catch
        ' handling.
        Try
            ' ReadBytes loads from an in-memory copy of the file; any other AssemblyPathKind value
            ' falls to LoadFrom, which is given the path itself.
            If vReadBytes = Definitions.AssemblyPathKind.ReadBytes Then
                ' OpenRead throws for a missing or unreadable file; the exception goes to the
                ' general Catch below and, unless fatal, gives a Nothing result.
                Dim fs As IO.FileStream = IO.File.OpenRead(vPath)
                Dim rawassembly As Integer = fs.Length
                ' The upper bound is Length minus one, so the array holds exactly Length bytes.
                ' For example, a 4096-byte file gives buf(4095), with indexes 0 to 4095.
                Dim buf(rawassembly - 1) As Byte
                fs.Read(buf, 0, rawassembly)
                ' The stream is closed before the assembly is built, so this method keeps no
                ' handle on the file while loading from the buffer.
                fs.Close()
                ' Assembly.Load(Byte()) builds the assembly from the buffer contents, not from the
                ' file on disk.
                mqAssembly = Reflection.Assembly.Load(buf)
            Else
                ' LoadFrom takes the full path and lets the runtime read the file itself.
                mqAssembly = Reflection.Assembly.LoadFrom(vPath)
            End If
        Catch e As BadImageFormatException
            ' Ignore: Skip DLL error
        Catch ex As Exception
            ' Only exceptions that FilterHelper.IsFatalException reports as fatal leave this
            ' method; all other failures, like the image-format error above, are swallowed and
            ' leave the result Nothing.
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        ' The assignment happens only after a load succeeds, so the value returned is either a
        ' loaded assembly or Nothing.
        Return mqAssembly
    End Function

    ''' <summary>
    ''' Return a list of assemblies
    ''' </summary>
    ''' <param name="vApplication"></param>
    ''' <param name="vSearchType"></param>
    ''' <returns></returns>
    ''' <remarks>The application at the current time is only Visual Studio. But same functions could be implemented in the future for another application (like MS Word or Excel)</remarks>
    Private Shared Function SearchAssemblies(ByVal vApplication As AddInHost, _
        ByVal vSearchType As Definitions.AssemblySearchType) As List(Of LoadedAssembly)

        ' Collects one LoadedAssembly for each accepted DLL. A DLL found in two search folders, or
        ' in a folder listed twice, is added twice; PopulateComboBox drops such repeats by their
        ' display text.
        Dim mmList As New List(Of LoadedAssembly)
        ' Decides for each file whether the DLL enters the list; only the search-type Select below
        ' sets it to True.
        Dim mqLoad As Boolean

        ' Enumerate all DLL in specified folders
        Dim maSearchFolders As List(Of String) = GetAssemblyFolders(vApplication)
        ' GetAssemblyFolders as shown always returns a list, possibly empty, so this check only
        ' guards against Nothing.
        If Not maSearchFolders Is Nothing Then
            For Each mwFolder As String In maSearchFolders
                ' Folders rejected by IsIncludedFolder are skipped entirely, before any of their
                ' files are listed.
                If IsIncludedFolder(vApplication, mwFolder) Then
                    ' Only the top level of each folder is listed, because GetFiles with a pattern
                    ' and no search option does not recurse. This call sits outside the inner Try,
                    ' so an exception raised while listing a folder is not handled here and leaves
                    ' SearchAssemblies.
                    For Each mwFile As String In IO.Directory.GetFiles(mwFolder, "*.dll")
                        Try
                            ' Only the bare file name goes to the name lists, so the folder a file
                            ' lives in never affects the name tests.
                            Dim mwFileName As String = IO.Path.GetFileName(mwFile)

                            ' Reset for every file, so a decision made for one file never carries
                            ' over to the next.
                            mqLoad = False
                            ' IsNotRuntimeFile returns True for names that are not in its
                            ' runtime list, so only files passing this test go on to be
                            ' considered.
                            If IsNotRuntimeFile(mwFileName) Then
                                ' Filtered applies both name lists, while All applies only the
                                ' runtime list; any other search type leaves mqLoad False and the
                                ' file is skipped. For example, mscorlib.dll in the runtime
                                ' directory passes IsNotRuntimeFile, so All lists it but Filtered
                                ' drops it through IsNotKnownLibrary; clr.dll is dropped in both
                                ' modes.
                                Select Case vSearchType
                                    ' Filtered also drops the well-known libraries.
                                    ' IsNotKnownLibrary returns True only for names absent
                                    ' from that list.
                                    Case Definitions.AssemblySearchType.Filtered
                                        If IsNotKnownLibrary(mwFileName) Then
                                            mqLoad = True
                                        End If
                                    Case Definitions.AssemblySearchType.All
                                        mqLoad = True
                                End Select

                                If mqLoad Then
                                    ' GetAssemblyName reads only the assembly's identity from the
                                    ' file and does not load the assembly into the application
                                    ' domain. A native DLL makes it throw BadImageFormatException,
                                    ' which the first Catch below swallows without a message.
                                    Dim maAssemblyName As Reflection.AssemblyName = System.Reflection.AssemblyName.GetAssemblyName(mwFile)
                                    If Not maAssemblyName Is Nothing Then
                                        ' The entry is built from the host and the AssemblyName
                                        ' read from the file, not from a loaded assembly.
                                        Dim maItem As New LoadedAssembly(vApplication, maAssemblyName)
                                        ' Only files that passed the name tests and whose identity
                                        ' could be read reach the list.
                                        mmList.Add(maItem)
                                    End If
                                End If
                            End If
                        Catch ee As BadImageFormatException
                        Catch ex As Exception
                            ' Any other failure for a single file is reported through the host,
                            ' and the loop goes on with the next file, so one unreadable file does
                            ' not end the scan.
                            vApplication.ShowException(ex, "")
                        End Try
                    Next
                End If
            Next
        End If

        ' The list keeps the order in which folders and files were visited and is neither sorted
        ' nor deduplicated; PopulateComboBox does both.
        Return mmList
    End Function

    ''' <summary>
    ''' Filter some unwanted folder for the assembly list
    ''' </summary>
    ''' <param name="vApplication"></param>
    ''' <param name="vFolder"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function IsIncludedFolder(ByVal vApplication As AddInHost, ByVal vFolder As String) As Boolean
        ' Starts True, so a folder that matches none of the fragments below is included.
        Dim mqSuccess As Boolean = True
        ' Upper-casing makes the fragment tests case-insensitive, so every fragment below must be
        ' written in upper case with backslash separators. For example,
        ' "c:\windows\microsoft.net\framework\v4.0.30319" becomes
        ' "C:\WINDOWS\MICROSOFT.NET\FRAMEWORK\V4.0.30319" and matches "FRAMEWORK\V4.0". vFolder is
        ' ByVal, so the caller's string is unchanged.
        vFolder = vFolder.ToUpper

        ' Skip some folders
        If vFolder.IndexOf("MICROSOFT.NET\ADOMD.NET") <> AppConstants.NotFoundIndex Then
            ' This fragment and the next one exclude their folders for every IDE version.
            mqSuccess = False
        ElseIf vFolder.IndexOf("SQL SERVER") <> AppConstants.NotFoundIndex Then
            mqSuccess = False
            ' Skip .NET 3.0 or 3.5 specific assemblies
        ElseIf vFolder.IndexOf("FRAMEWORK\V3.0") <> AppConstants.NotFoundIndex Then
            ' For the framework-version fragments, the folder is dropped only for the IDE versions
            ' listed in the Case. With any other version no Case matches and mqSuccess stays True:
            ' a FRAMEWORK\V3.0 folder is dropped under VS2005 but kept under VS2008.
            Select Case vApplication.Ide.Version
                Case PageKindRequest.VS2005
                    mqSuccess = False
            End Select
        ElseIf vFolder.IndexOf("FRAMEWORK\V3.5") <> AppConstants.NotFoundIndex Then
            ' This follows the same rule as the v3.0 branch: a FRAMEWORK\V3.5 folder is dropped
            ' only when the host reports VS2005.
            Select Case vApplication.Ide.Version
                Case PageKindRequest.VS2005
                    mqSuccess = False
            End Select

            ' Skip .NET 4.0 or 4.5 specific assemblies
        ElseIf vFolder.IndexOf("FRAMEWORK\V4.0") <> AppConstants.NotFoundIndex Then
            ' Both VS2005 and VS2008 drop FRAMEWORK\V4.0 folders, while VS2010 and VS2012 keep
            ' them.
            Select Case vApplication.Ide.Version
                Case PageKindRequest.VS2005, PageKindRequest.VS2008
                    mqSuccess = False
            End Select

        ElseIf vFolder.IndexOf("MICROSOFT VISUAL STUDIO 11.0\BLEND") <> AppConstants.NotFoundIndex Then
            ' This fragment and the two that follow exclude their folders whatever the IDE
            ' version.
            mqSuccess = False
        ElseIf vFolder.IndexOf("MICROSOFT SDKS\MICROSOFT SYNC FRAMEWORK\V1.0\RUNTIME\X86") <> AppConstants.NotFoundIndex Then
            mqSuccess = False
        ElseIf vFolder.IndexOf("MICROSOFT SHARED\VSTO") <> AppConstants.NotFoundIndex Then
            mqSuccess = False
        End If

        ' True means SearchAssemblies goes on to list the DLL files in this folder.
        Return mqSuccess
    End Function

    ''' <summary>
    ''' Return false for known runtime and native files
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function IsNotRuntimeFile(ByVal vName As String) As Boolean
        ' Starts True, so any name not listed below counts as not a runtime file and is kept.
        Dim mqSuccess As Boolean = True
        ' Lower-casing lets the Select match whatever case the file system reports, so every Case
        ' string must be lower case and include the ".dll" extension. For example, "Clr.DLL"
        ' becomes "clr.dll", matches its Case, and the function returns False.
        Dim mwName As String = vName.ToLower

        ' Each Case is an exact match on the whole name with no wildcards, so a name that differs
        ' by any character needs its own entry.
        Select Case mwName
            Case "_sfsweeper.dll" : mqSuccess = False
            Case "alink.dll" : mqSuccess = False
            Case "adonetdiag.dll" : mqSuccess = False
            Case "aspnet_filter.dll" : mqSuccess = False
            Case "aspnet_isapi.dll" : mqSuccess = False
            Case "aspnet_perf.dll" : mqSuccess = False
            Case "aspnet_rc.dll" : mqSuccess = False
            Case "c_g18030.dll" : mqSuccess = False
            Case "clr.dll" : mqSuccess = False
            Case "clrcompression.dll" : mqSuccess = False
            Case "clretwrc.dll" : mqSuccess = False
            Case "clrjit.dll" : mqSuccess = False
            Case "corperfmonext.dll" : mqSuccess = False
            Case "cscomp.dll" : mqSuccess = False
            Case "culture.dll" : mqSuccess = False
            Case "dfdll.dll" : mqSuccess = False
            Case "diasymreader.dll" : mqSuccess = False
            Case "eventlogmessages.dll" : mqSuccess = False
            Case "filetracker.dll" : mqSuccess = False
            Case "fusion.dll" : mqSuccess = False
            Case "installutillib.dll" : mqSuccess = False
            Case "microsoft.witdatastore.dll" : mqSuccess = False
            Case "mmcaspext.dll" : mqSuccess = False
            Case "msbldver.dll" : mqSuccess = False
            Case "mscordacwks.dll" : mqSuccess = False
            Case "mscordbc.dll" : mqSuccess = False
            Case "mscordbi.dll" : mqSuccess = False
            Case "mscoreei.dll" : mqSuccess = False
            Case "mscoreeis.dll" : mqSuccess = False
            Case "mscorie.dll" : mqSuccess = False
            Case "mscorjit.dll" : mqSuccess = False
            Case "mscorld.dll" : mqSuccess = False
            Case "mscormmc.dll" : mqSuccess = False
            Case "mscorpe.dll" : mqSuccess = False
            Case "mscorpehost.dll" : mqSuccess = False
            Case "mscorrc.dll" : mqSuccess = False
            Case "mscorsec.dll" : mqSuccess = False
            Case "mscorsecimpl.dll" : mqSuccess = False
            Case "mscorsn.dll" : mqSuccess = False
            Case "mscorsvc.dll" : mqSuccess = False
            Case "mscorsvr.dll" : mqSuccess = False
            Case "mscortim.dll" : mqSuccess = False
            Case "mscorwks.dll" : mqSuccess = False
            Case "msvcp70.dll" : mqSuccess = False
            Case "msvcr70.dll" : mqSuccess = False
            Case "msvcr70d.dll" : mqSuccess = False
            Case "msvcr71.dll" : mqSuccess = False
            Case "msvcr71d.dll" : mqSuccess = False
            Case "mtxoci8.dll" : mqSuccess = False
            Case "netfxcfg.dll" : mqSuccess = False
            Case "netfxcfgprov.dll" : mqSuccess = False
            Case "nlssorting.dll" : mqSuccess = False
            Case "normalization.dll" : mqSuccess = False
            Case "perfcounter.dll" : mqSuccess = False
            Case "peverify.dll" : mqSuccess = False
            Case "sbscmp20_mscorlib.dll" : mqSuccess = False
            Case "sbsnclperf.dll" : mqSuccess = False
            Case "servicemodelevents.dll" : mqSuccess = False
            Case "servicemodelinstallrc.dll" : mqSuccess = False
            Case "servicemodelperformancecounters.dll" : mqSuccess = False
            Case "servicemodelregui.dll" : mqSuccess = False
            Case "servicemonikersupport.dll" : mqSuccess = False
            Case "shfusion.dll" : mqSuccess = False
            Case "shfusres.dll" : mqSuccess = False
            Case "sos.dll" : mqSuccess = False
            Case "system.enterpriseservices.thunk.dll" : mqSuccess = False
            Case "system.enterpriseservices.wrapper.dll" : mqSuccess = False
            Case "tlbref.dll" : mqSuccess = False
            Case "vjsc.dll" : mqSuccess = False
            Case "vjsnativ.dll" : mqSuccess = False
            Case "vsavb7rt.dll" : mqSuccess = False
            Case "webengine.dll" : mqSuccess = False
            Case "webengine4.dll" : mqSuccess = False
            Case "wminet_utils.dll" : mqSuccess = False
            Case "workflowservicehostperformancecounters.dll" : mqSuccess = False
        End Select

        ' True lets SearchAssemblies go on to consider the file; this test is applied in both the
        ' Filtered and the All search.
        Return mqSuccess
    End Function

    ''' <summary>
    ''' Return false for well-known assemblies that are left out of a filtered search
    ''' </summary>
    ''' <param name="vName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function IsNotKnownLibrary(ByVal vName As String) As Boolean
        ' Starts True, so names absent from the list count as not known and are kept in a filtered
        ' search.
        Dim mqSuccess As Boolean = True
        ' Same form as IsNotRuntimeFile: the lower-cased bare file name with its
        ' extension, so entries must be in lower case.
        Dim mwName As String = vName.ToLower

        ' SearchAssemblies calls this only for a Filtered search, so a name listed here is still
        ' shown by an All search unless IsNotRuntimeFile also rejects it.
        Select Case mwName
            Case "crystaldecisions.data.adodotnetinterop.dll" : mqSuccess = False
            Case "crystaldecisions.vsdesigner.dll" : mqSuccess = False
            Case "dao.dll" : mqSuccess = False
            Case "envdte100.dll" : mqSuccess = False
            Case "envdte80.dll" : mqSuccess = False
            Case "envdte90.dll" : mqSuccess = False
            Case "envdte90a.dll" : mqSuccess = False
            Case "fsharp.core.dll" : mqSuccess = False
            Case "fsharp.data.typeproviders.dll" : mqSuccess = False
            Case "interop.uiautomationclient.dll" : mqSuccess = False
            Case "ipdmctrl.dll" : mqSuccess = False
            Case "microsoft.build.cpptasks.common.v110.dll" : mqSuccess = False
            Case "microsoft.build.cpptasks.itanium.dll" : mqSuccess = False
            Case "microsoft.build.cpptasks.win32.dll" : mqSuccess = False
            Case "microsoft.build.cpptasks.x64.dll" : mqSuccess = False
            Case "microsoft.data.edm.dll" : mqSuccess = False
            Case "microsoft.data.entity.design.extensibility.dll" : mqSuccess = False
            Case "microsoft.data.odata.dll" : mqSuccess = False
            Case "microsoft.data.schema.dll" : mqSuccess = False
            Case "microsoft.data.schema.scriptdom.dll" : mqSuccess = False
            Case "microsoft.data.schema.scriptdom.sql.dll" : mqSuccess = False
            Case "microsoft.data.schema.sql.dll" : mqSuccess = False
            Case "microsoft.data.schema.tasks.dll" : mqSuccess = False
            Case "microsoft.data.schema.tasks.sql.dll" : mqSuccess = False
            Case "microsoft.data.schema.tools.dll" : mqSuccess = False
            Case "microsoft.data.schema.tools.sql.dll" : mqSuccess = False
            Case "microsoft.data.schema.utilities.dll" : mqSuccess = False
            Case "microsoft.data.services.dll" : mqSuccess = False
            Case "microsoft.data.services.client.dll" : mqSuccess = False
            Case "microsoft.data.services.design.dll" : mqSuccess = False
            Case "microsoft.internal.tasks.dataflow.dll" : mqSuccess = False
            Case "microsoft.msxml.dll" : mqSuccess = False
            Case "microsoft.office.infopath.permission.dll" : mqSuccess = False
            Case "microsoft.office.interop.access.dll" : mqSuccess = False
            Case "microsoft.office.interop.access.dao.dll" : mqSuccess = False
            Case "microsoft.office.interop.excel.dll" : mqSuccess = False
            Case "microsoft.office.interop.frontpage.dll" : mqSuccess = False
            Case "microsoft.office.interop.frontpageeditor.dll" : mqSuccess = False
            Case "microsoft.office.interop.graph.dll" : mqSuccess = False
            Case "microsoft.office.interop.infopath.dll" : mqSuccess = False
            Case "microsoft.office.interop.infopath.semitrust.dll" : mqSuccess = False
            Case "microsoft.office.interop.infopath.xml.dll" : mqSuccess = False
            Case "microsoft.office.interop.msproject.dll" : mqSuccess = False
            Case "microsoft.office.interop.onenote.dll" : mqSuccess = False
            Case "microsoft.office.interop.outlook.dll" : mqSuccess = False
            Case "microsoft.office.interop.outlookviewctl.dll" : mqSuccess = False
            Case "microsoft.office.interop.owc11.dll" : mqSuccess = False
            Case "microsoft.office.interop.powerpoint.dll" : mqSuccess = False
            Case "microsoft.office.interop.publisher.dll" : mqSuccess = False
            Case "microsoft.office.interop.sharepointdesigner.dll" : mqSuccess = False
            Case "microsoft.office.interop.sharepointdesignerpage.dll" : mqSuccess = False
            Case "microsoft.office.interop.smarttag.dll" : mqSuccess = False
            Case "microsoft.office.interop.visio.dll" : mqSuccess = False
            Case "microsoft.office.interop.visio.saveasweb.dll" : mqSuccess = False
            Case "microsoft.office.interop.visocx.dll" : mqSuccess = False
            Case "microsoft.office.interop.word.dll" : mqSuccess = False
            Case "microsoft.office.tools.dll" : mqSuccess = False
            Case "microsoft.office.tools.common.v4.0.utilities.dll" : mqSuccess = False
            Case "microsoft.office.tools.common2007.dll" : mqSuccess = False
            Case "microsoft.office.tools.excel.v4.0.utilities.dll" : mqSuccess = False
            Case "microsoft.office.tools.outlook.v4.0.utilities.dll" : mqSuccess = False
            Case "microsoft.office.tools.v4.0.framework.dll" : mqSuccess = False
            Case "microsoft.office.tools.v9.0.dll" : mqSuccess = False
            Case "microsoft.office.tools.word.v4.0.utilities.dll" : mqSuccess = False
            Case "microsoft.qualitytools.testing.fakes.dll" : mqSuccess = False
            Case "microsoft.servicemodel.domainservices.tools.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.build.client.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.build.common.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.build.workflow.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.common.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.deleteteamproject.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.deployment.workflow.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.diff.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.discussion.client.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.projectmanagement.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.testmanagement.client.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.testmanagement.common.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.versioncontrol.client.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.versioncontrol.common.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.versioncontrol.common.integration.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.workitemtracking.client.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.workitemtracking.client.cache.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.workitemtracking.client.datastore.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.workitemtracking.client.datastoreloader.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.workitemtracking.client.provision.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.workitemtracking.client.querylanguage.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.workitemtracking.client.ruleengine.dll" : mqSuccess = False
            Case "microsoft.teamfoundation.workitemtracking.common.dll" : mqSuccess = False
            Case "microsoft.vbe.interop.dll" : mqSuccess = False
            Case "microsoft.vbe.interop.forms.dll" : mqSuccess = False
            Case "microsoft.visualc.applicationverifier.dll" : mqSuccess = False
            Case "microsoft.visualstudio.architecturetools.extensibility.dll" : mqSuccess = False
            Case "microsoft.visualstudio.commandbars.dll" : mqSuccess = False
            Case "microsoft.visualstudio.componentmodelhost.dll" : mqSuccess = False
            Case "microsoft.visualstudio.data.schema.package.dll" : mqSuccess = False
            Case "microsoft.visualstudio.data.schema.package.sql.dll" : mqSuccess = False
            Case "microsoft.visualstudio.debugger.parallel.multivaluevisualizers.dll" : mqSuccess = False
            Case "microsoft.visualstudio.debuggervisualizers.dll" : mqSuccess = False
            Case "microsoft.visualstudio.graphmodel.dll" : mqSuccess = False
            Case "microsoft.visualstudio.intellitrace.dll" : mqSuccess = False
            Case "microsoft.visualstudio.language.navigateto.interfaces.dll" : mqSuccess = False
            Case "microsoft.visualstudio.modeling.sdk.integration.10.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.modeling.sdk.integration.11.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.performancetools.automation.dll" : mqSuccess = False
            Case "microsoft.visualstudio.qualitytools.codeduitestframework.dll" : mqSuccess = False
            Case "microsoft.visualstudio.qualitytools.common.dll" : mqSuccess = False
            Case "microsoft.visualstudio.qualitytools.executioncommon.dll" : mqSuccess = False
            Case "microsoft.visualstudio.qualitytools.loadtestframework.dll" : mqSuccess = False
            Case "microsoft.visualstudio.qualitytools.unittestframework.dll" : mqSuccess = False
            Case "microsoft.visualstudio.qualitytools.webtestframework.dll" : mqSuccess = False
            Case "microsoft.visualstudio.sharepoint.dll" : mqSuccess = False
            Case "microsoft.visualstudio.sharepoint.commands.dll" : mqSuccess = False
            Case "microsoft.visualstudio.sharepoint.explorer.extensions.dll" : mqSuccess = False
            Case "microsoft.visualstudio.smartdevice.unittestframework.dll" : mqSuccess = False
            Case "microsoft.visualstudio.templatewizardinterface.dll" : mqSuccess = False
            Case "microsoft.visualstudio.testtools.uitest.common.dll" : mqSuccess = False
            Case "microsoft.visualstudio.testtools.uitest.extension.dll" : mqSuccess = False
            Case "microsoft.visualstudio.testtools.uitesting.dll" : mqSuccess = False
            Case "microsoft.visualstudio.texttemplating.modeling.10.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.texttemplating.modeling.11.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.adapter.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.adapter.v9.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.addinmanager.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.comrpcchannel.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.contract.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.contract.v10.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.contract.v9.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.designtime.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.designtime.v9.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.hosting.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.hosting.v10.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.hosting.v9.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.runtime.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.runtime.v10.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.runtime.v9.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.serverdocument.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.serverdocument.v10.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.applications.serverdocument.v9.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.office.contract.v10.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.office.contract.v9.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.office.runtime.v10.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.tools.office.runtime.v9.0.dll" : mqSuccess = False
            Case "microsoft.visualstudio.uml.interfaces.dll" : mqSuccess = False
            Case "microsoft.visualstudio.vscontentinstaller.dll" : mqSuccess = False
            Case "microsoft.visualstudio.vshelp.dll" : mqSuccess = False
            Case "microsoft.visualstudio.vshelp80.dll" : mqSuccess = False
            Case "microsoft.visualstudio.xmleditor.dll" : mqSuccess = False
            Case "microsoft.web.infrastructure.dll" : mqSuccess = False
            Case "microsoft.web.webpages.oauth.dll" : mqSuccess = False
            Case "microsoft.windows.design.dll" : mqSuccess = False
            Case "microsoft.windows.design.extensibility.dll" : mqSuccess = False
            Case "microsoft.windows.design.interaction.dll" : mqSuccess = False
            Case "microsoft.windows.design.markup.dll" : mqSuccess = False
            Case "mscomctl.dll" : mqSuccess = False
            Case "nuget.core.dll" : mqSuccess = False
            Case "policy.2.3.fsharp.core.dll" : mqSuccess = False
            Case "system.componentmodel.annotations.dll" : mqSuccess = False
            Case "system.data.sqlserverce.dll" : mqSuccess = False
            Case "system.net.http.formatting.dll" : mqSuccess = False
            Case "system.runtime.numerics.dll" : mqSuccess = False
            Case "system.servicemodel.domainservices.entityframework.dll" : mqSuccess = False
            Case "system.servicemodel.domainservices.hosting.dll" : mqSuccess = False
            Case "system.servicemodel.domainservices.hosting.odata.dll" : mqSuccess = False
            Case "system.servicemodel.domainservices.server.dll" : mqSuccess = False
            Case "system.spatial.dll" : mqSuccess = False
            Case "system.text.encoding.extensions.dll" : mqSuccess = False
            Case "system.web.helpers.dll" : mqSuccess = False
            Case "system.web.http.dll" : mqSuccess = False
            Case "system.web.http.selfhost.dll" : mqSuccess = False
            Case "system.web.http.webhost.dll" : mqSuccess = False
            Case "system.web.razor.dll" : mqSuccess = False
            Case "system.web.webpages.dll" : mqSuccess = False
            Case "system.web.webpages.administration.dll" : mqSuccess = False
            Case "system.web.webpages.deployment.dll" : mqSuccess = False
            Case "system.web.webpages.razor.dll" : mqSuccess = False
            Case "system.xml.xdocument.dll" : mqSuccess = False
            Case "system.xml.xmlserializer.dll" : mqSuccess = False
            Case "uiacomwrapper.dll" : mqSuccess = False
            Case "vslangproj100.dll" : mqSuccess = False
            Case "vslangproj110.dll" : mqSuccess = False
            Case "vslangproj80.dll" : mqSuccess = False
            Case "vslangproj90.dll" : mqSuccess = False
            Case "vswebsite.interop.dll" : mqSuccess = False
            Case "vswebsite.interop100.dll" : mqSuccess = False
            Case "vswebsite.interop90.dll" : mqSuccess = False
            Case "webmatrix.data.dll" : mqSuccess = False
            Case "webmatrix.webdata.dll" : mqSuccess = False
            Case "accessibility.dll" : mqSuccess = False
            Case "adodb.dll" : mqSuccess = False
            Case "aspnetmmcext.dll" : mqSuccess = False
            Case "crvspackagelib.dll" : mqSuccess = False
            Case "crystaldecisions.crystalreports.engine.dll" : mqSuccess = False
            Case "crystaldecisions.reportsource.dll" : mqSuccess = False
            Case "crystaldecisions.shared.dll" : mqSuccess = False
            Case "crystalenterpriselib.dll" : mqSuccess = False
            Case "crystalinfostorelib.dll" : mqSuccess = False
            Case "crystalkeycodelib.dll" : mqSuccess = False
            Case "crystalpluginmgrlib.dll" : mqSuccess = False
            Case "crystalreportpluginlib.dll" : mqSuccess = False
            Case "cscompmgd.dll" : mqSuccess = False
            Case "custommarshalers.dll" : mqSuccess = False
            Case "ieexecremote.dll" : mqSuccess = False
            Case "envdte.dll" : mqSuccess = False
            Case "extensibility.dll" : mqSuccess = False
            Case "iehost.dll" : mqSuccess = False
            Case "iiehost.dll" : mqSuccess = False
            Case "isymwrapper.dll" : mqSuccess = False
            Case "mcppcodedomparser.dll" : mqSuccess = False
            Case "mcppcodedomprovider.dll" : mqSuccess = False
            Case "microsoft.activities.build.dll" : mqSuccess = False
            Case "microsoft.build.dll" : mqSuccess = False
            Case "microsoft.build.conversion.dll" : mqSuccess = False
            Case "microsoft.build.conversion.v3.5.dll" : mqSuccess = False
            Case "microsoft.build.conversion.v4.0.dll" : mqSuccess = False
            Case "microsoft.build.engine.dll" : mqSuccess = False
            Case "microsoft.build.engine.dll" : mqSuccess = False
            Case "microsoft.build.framework.dll" : mqSuccess = False
            Case "microsoft.build.framework.dll" : mqSuccess = False
            Case "microsoft.build.tasks.dll" : mqSuccess = False
            Case "microsoft.build.tasks.v4.0.dll" : mqSuccess = False
            Case "microsoft.build.utilities.dll" : mqSuccess = False
            Case "microsoft.build.utilities.v3.5.dll" : mqSuccess = False
            Case "microsoft.build.utilities.v4.0.dll" : mqSuccess = False
            Case "microsoft.build.visualjsharp.dll" : mqSuccess = False
            Case "microsoft.compactframework.build.tasks.dll" : mqSuccess = False
            Case "microsoft.csharp.dll" : mqSuccess = False
            Case "microsoft.data.entity.build.tasks.dll" : mqSuccess = False
            Case "microsoft.deployment.compression.dll" : mqSuccess = False
            Case "microsoft.deployment.compression.cab.dll" : mqSuccess = False
            Case "microsoft.deployment.compression.zip.dll" : mqSuccess = False
            Case "microsoft.deployment.resources.dll" : mqSuccess = False
            Case "microsoft.deployment.windowsinstaller.dll" : mqSuccess = False
            Case "microsoft.deployment.windowsinstaller.linq.dll" : mqSuccess = False
            Case "microsoft.deployment.windowsinstaller.package.dll" : mqSuccess = False
            Case "microsoft.exceptionmessagebox.dll" : mqSuccess = False
            Case "microsoft.jscript.dll" : mqSuccess = False
            Case "microsoft.mshtml.dll" : mqSuccess = False
            Case "microsoft.servicemodel.channels.mail.dll" : mqSuccess = False
            Case "microsoft.servicemodel.channels.mail.exchangewebservice.dll" : mqSuccess = False
            Case "microsoft.sqlserver.connectioninfo.dll" : mqSuccess = False
            Case "microsoft.sqlserver.regsvrenum.dll" : mqSuccess = False
            Case "microsoft.sqlserver.replication.dll" : mqSuccess = False
            Case "microsoft.sqlserver.rmo.dll" : mqSuccess = False
            Case "microsoft.sqlserver.servicebrokerenum.dll" : mqSuccess = False
            Case "microsoft.sqlserver.smo.dll" : mqSuccess = False
            Case "microsoft.sqlserver.smoenum.dll" : mqSuccess = False
            Case "microsoft.sqlserver.sqlenum.dll" : mqSuccess = False
            Case "microsoft.sqlserver.sstring.dll" : mqSuccess = False
            Case "microsoft.sqlserver.wmienum.dll" : mqSuccess = False
            Case "microsoft.stdformat.dll" : mqSuccess = False
            Case "microsoft.synchronization.data.dll" : mqSuccess = False
            Case "microsoft.synchronization.data.server.dll" : mqSuccess = False
            Case "microsoft.synchronization.data.sqlserverce.dll" : mqSuccess = False
            Case "microsoft.transactions.bridge.dll" : mqSuccess = False
            Case "microsoft.transactions.bridge.dtc.dll" : mqSuccess = False
            Case "microsoft.visualbasic.dll" : mqSuccess = False
            Case "microsoft.visualbasic.activities.compiler.dll" : mqSuccess = False
            Case "microsoft.visualbasic.compatibility.dll" : mqSuccess = False
            Case "microsoft.visualbasic.compatibility.data.dll" : mqSuccess = False
            Case "microsoft.visualbasic.vsa.dll" : mqSuccess = False
            Case "microsoft.visualc.dll" : mqSuccess = False
            Case "microsoft.visualc.stlclr.dll" : mqSuccess = False
            Case "microsoft.visualstudio.vccodemodel.dll" : mqSuccess = False
            Case "microsoft.visualstudio.vcproject.dll" : mqSuccess = False
            Case "microsoft.visualstudio.vcprojectengine.dll" : mqSuccess = False
            Case "microsoft.visualstudio.teamsystem.data.dll" : mqSuccess = False
            Case "microsoft.visualstudio.teamsystem.data.tasks.dll" : mqSuccess = False
            Case "microsoft.visualstudio.teamsystem.data.unittesting.dll" : mqSuccess = False
            Case "microsoft.vsa.dll" : mqSuccess = False
            Case "microsoft.vsa.vb.codedomprocessor.dll" : mqSuccess = False
            Case "microsoft_vsavb.dll" : mqSuccess = False
            Case "microsoft.web.delegation.dll" : mqSuccess = False
            Case "microsoft.web.deployment.dll" : mqSuccess = False
            Case "microsoft.web.deployment.backup.dll" : mqSuccess = False
            Case "microsoft.windows.applicationserver.applications.dll" : mqSuccess = False
            Case "mscorcfg.dll" : mqSuccess = False
            ' mscorlib.dll is listed here and not in IsNotRuntimeFile, so it is hidden only by a
            ' Filtered search.
            Case "mscorlib.dll" : mqSuccess = False
            Case "msdatasrc.dll" : mqSuccess = False
            Case "msddslmp.dll" : mqSuccess = False
            Case "msddsp.dll" : mqSuccess = False
            Case "office.dll" : mqSuccess = False
            Case "presentationbuildtasks.dll" : mqSuccess = False
            Case "presentationcore.dll" : mqSuccess = False
            Case "presentationframework.dll" : mqSuccess = False
            Case "presentationframework.aero.dll" : mqSuccess = False
            Case "presentationframework.classic.dll" : mqSuccess = False
            Case "presentationframework.luna.dll" : mqSuccess = False
            Case "presentationframework.royale.dll" : mqSuccess = False
            Case "reachframework.dll" : mqSuccess = False
            Case "regcode.dll" : mqSuccess = False
            Case "smdiagnostics.dll" : mqSuccess = False
            Case "stdole.dll" : mqSuccess = False
            Case "sysglobl.dll" : mqSuccess = False
            Case "system.activities.dll" : mqSuccess = False
            Case "system.activities.core.presentation.dll" : mqSuccess = False
            Case "system.activities.durableinstancing.dll" : mqSuccess = False
            Case "system.activities.presentation.dll" : mqSuccess = False
            Case "system.addin.dll" : mqSuccess = False
            Case "system.addin.contract.dll" : mqSuccess = False
            Case "system.addin.contract.dll" : mqSuccess = False
            Case "system.collections.dll" : mqSuccess = False
            Case "system.collections.concurrent.dll" : mqSuccess = False
            Case "system.componentmodel.dll" : mqSuccess = False
            Case "system.componentmodel.composition.dll" : mqSuccess = False
            Case "system.componentmodel.composition.attributedmodel.dll" : mqSuccess = False
            Case "system.componentmodel.composition.hosting.dll" : mqSuccess = False
            Case "system.componentmodel.composition.primitives.dll" : mqSuccess = False
            Case "system.componentmodel.composition.registration.dll" : mqSuccess = False
            Case "system.componentmodel.dataannotations.dll" : mqSuccess = False
            Case "system.componentmodel.eventbasedasync.dll" : mqSuccess = False
            Case "system.configuration.dll" : mqSuccess = False
            Case "system.core.dll" : mqSuccess = False
            Case "system.data.entity.design.dll" : mqSuccess = False
            Case "system.data.datasetextensions.dll" : mqSuccess = False
            Case "system.data.linq.dll" : mqSuccess = False
            Case "system.data.services.client.dll" : mqSuccess = False
            Case "system.data.services.design.dll" : mqSuccess = False
            Case "system.data.services.dll" : mqSuccess = False
            Case "system.data.sqlxml.dll" : mqSuccess = False
            Case "system.deployment.dll" : mqSuccess = False
            Case "system.device.dll" : mqSuccess = False
            Case "system.diagnostics.contracts.dll" : mqSuccess = False
            Case "system.diagnostics.debug.dll" : mqSuccess = False
            Case "system.diagnostics.tools.dll" : mqSuccess = False
            Case "system.diagnostics.tracing.dll" : mqSuccess = False
            Case "system.directoryservices.accountmanagement.dll" : mqSuccess = False
            Case "system.directoryservices.protocols.dll" : mqSuccess = False
            Case "system.drawing.design.dll" : mqSuccess = False
            Case "system.dynamic.dll" : mqSuccess = False
            Case "system.dynamic.runtime.dll" : mqSuccess = False
            Case "system.enterpriseservices.dll" : mqSuccess = False
            Case "system.globalization.dll" : mqSuccess = False
            Case "system.identitymodel.dll" : mqSuccess = False
            Case "system.identitymodel.selectors.dll" : mqSuccess = False
            Case "system.identitymodel.services.dll" : mqSuccess = False
            Case "system.io.dll" : mqSuccess = False
            Case "system.io.compression.dll" : mqSuccess = False
            Case "system.io.compression.filesystem.dll" : mqSuccess = False
            Case "system.io.log.dll" : mqSuccess = False
            Case "system.linq.dll" : mqSuccess = False
            Case "system.linq.expressions.dll" : mqSuccess = False
            Case "system.linq.parallel.dll" : mqSuccess = False
            Case "system.linq.queryable.dll" : mqSuccess = False
            Case "system.management.dll" : mqSuccess = False
            Case "system.management.instrumentation.dll" : mqSuccess = False
            Case "system.net.dll" : mqSuccess = False
            Case "system.net.http.dll" : mqSuccess = False
            Case "system.net.http.rtc.dll" : mqSuccess = False
            Case "system.net.http.webrequest.dll" : mqSuccess = False
            Case "system.net.networkinformation.dll" : mqSuccess = False
            Case "system.net.primitives.dll" : mqSuccess = False
            Case "system.net.requests.dll" : mqSuccess = False
            Case "system.numerics.dll" : mqSuccess = False
            Case "system.objectmodel.dll" : mqSuccess = False
            Case "system.printing.dll" : mqSuccess = False
            Case "system.reflection.dll" : mqSuccess = False
            Case "system.reflection.context.dll" : mqSuccess = False
            Case "system.reflection.emit.dll" : mqSuccess = False
            Case "system.reflection.emit.ilgeneration.dll" : mqSuccess = False
            Case "system.reflection.emit.lightweight.dll" : mqSuccess = False
            Case "system.reflection.extensions.dll" : mqSuccess = False
            Case "system.reflection.primitives.dll" : mqSuccess = False
            Case "system.resources.resourcemanager.dll" : mqSuccess = False
            Case "system.runtime.dll" : mqSuccess = False
            Case "system.runtime.caching.dll" : mqSuccess = False
            Case "system.runtime.durableinstancing.dll" : mqSuccess = False
            Case "system.runtime.extensions.dll" : mqSuccess = False
            Case "system.runtime.interopservices.dll" : mqSuccess = False
            Case "system.runtime.interopservices.windowsruntime.dll" : mqSuccess = False
            Case "system.runtime.remoting.dll" : mqSuccess = False
            Case "system.runtime.serialization.dll" : mqSuccess = False
            Case "system.runtime.serialization.formatters.soap.dll" : mqSuccess = False
            Case "system.runtime.serialization.json.dll" : mqSuccess = False
            Case "system.runtime.serialization.primitives.dll" : mqSuccess = False
            Case "system.runtime.serialization.xml.dll" : mqSuccess = False
            Case "system.security.dll" : mqSuccess = False
            Case "system.security.principal.dll" : mqSuccess = False
            Case "system.servicemodel.dll" : mqSuccess = False
            Case "system.servicemodel.activation.dll" : mqSuccess = False
            Case "system.servicemodel.activities.dll" : mqSuccess = False
            Case "system.servicemodel.channels.dll" : mqSuccess = False
            Case "system.servicemodel.discovery.dll" : mqSuccess = False
            Case "system.servicemodel.duplex.dll" : mqSuccess = False
            Case "system.servicemodel.http.dll" : mqSuccess = False
            Case "system.servicemodel.internals.dll" : mqSuccess = False
            Case "system.servicemodel.nettcp.dll" : mqSuccess = False
            Case "system.servicemodel.primitives.dll" : mqSuccess = False
            Case "system.servicemodel.security.dll" : mqSuccess = False
            Case "system.servicemodel.routing.dll" : mqSuccess = False
            Case "system.servicemodel.servicemoniker40.dll" : mqSuccess = False
            Case "system.servicemodel.washosting.dll" : mqSuccess = False
            Case "system.servicemodel.web.dll" : mqSuccess = False
            Case "system.speech.dll" : mqSuccess = False
            Case "system.text.encoding.dll" : mqSuccess = False
            Case "system.text.regularexpressions.dll" : mqSuccess = False
            Case "system.threading.dll" : mqSuccess = False
            Case "system.threading.tasks.dll" : mqSuccess = False
            Case "system.threading.tasks.dataflow.dll" : mqSuccess = False
            Case "system.threading.tasks.parallel.dll" : mqSuccess = False
            Case "system.transactions.dll" : mqSuccess = False
            Case "system.web.abstractions.dll" : mqSuccess = False
            Case "system.web.applicationservices.dll" : mqSuccess = False
            Case "system.web.extensions.design.dll" : mqSuccess = False
            Case "system.web.datavisualization.design.dll" : mqSuccess = False
            Case "system.web.dynamicdata.design.dll" : mqSuccess = False
            Case "system.web.entity.design.dll" : mqSuccess = False
            Case "system.web.regularexpressions.dll" : mqSuccess = False
            Case "system.web.routing.dll" : mqSuccess = False
            Case "system.windows.dll" : mqSuccess = False
            Case "system.windows.forms.datavisualization.design.dll" : mqSuccess = False
            Case "system.windows.presentation.dll" : mqSuccess = False
            Case "system.workflow.runtime.dll" : mqSuccess = False
            Case "system.xml.dll" : mqSuccess = False
            Case "system.xml.readerwriter.dll" : mqSuccess = False
            Case "system.xml.serialization.dll" : mqSuccess = False
            Case "system.xaml.dll" : mqSuccess = False
            Case "system.xaml.hosting.dll" : mqSuccess = False
            Case "system.xml.linq.dll" : mqSuccess = False
            Case "uiautomationclient.dll" : mqSuccess = False
            Case "uiautomationclientsideproviders.dll" : mqSuccess = False
            Case "uiautomationprovider.dll" : mqSuccess = False
            Case "uiautomationtypes.dll" : mqSuccess = False
            Case "vjscor.dll" : mqSuccess = False
            Case "vjsharpcodeprovider.dll" : mqSuccess = False
            Case "vjsjbc.dll" : mqSuccess = False
            Case "vjslib.dll" : mqSuccess = False
            Case "vjslibcw.dll" : mqSuccess = False
            Case "vjssupuilib.dll" : mqSuccess = False
            Case "vjsvwaux.dll" : mqSuccess = False
            Case "vjswfc.dll" : mqSuccess = False
            Case "vjswfcbrowserstublib.dll" : mqSuccess = False
            Case "vjswfccw.dll" : mqSuccess = False
            Case "vjswfchtml.dll" : mqSuccess = False
            Case "vslangproj.dll" : mqSuccess = False
            Case "vslangproj2.dll" : mqSuccess = False
            Case "vsmacrohierarchylib.dll" : mqSuccess = False
            Case "windowsbase.dll" : mqSuccess = False
            Case "windowsformsintegration.dll" : mqSuccess = False
            Case "xamlbuildtask.dll" : mqSuccess = False
            Case "xsdbuildtask.dll" : mqSuccess = False
        End Select

        ' False removes the file from a filtered search only; it does not stop the file from being
        ' loaded by any of the load methods in this class.
        Return mqSuccess
    End Function

    ''' <summary>
    ''' Build a list of specific folders for the application
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetAssemblyFolders(ByVal vApplication As AddInHost) As List(Of String)
        ' The list is built in order: the runtime directory first, then the registry folders, then
        ' the project output folders; nothing here removes repeats.
        Dim mmList As New List(Of String)

        ' Add main folder
        Try
            ' The runtime directory is added without the existence check that the registry and
            ' project folders go through.
            Dim mwBaseFolder As String = FilterHelper.GetRuntimeDirectory()
            mmList.Add(mwBaseFolder)

            ' Add assembly folders
            AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\AssemblyFolders", mmList)
            ' Each newer IDE version reads the keys of the older ones plus its own, so VS2005
            ' reads one AssemblyFoldersEx key and VS2012 reads four. An IDE version not listed
            ' reads none of them and gets only the runtime directory, the AssemblyFolders entries
            ' and the project folders.
            Select Case vApplication.Ide.Version
                Case PageKindRequest.VS2005
                    AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\v2.0.50727\AssemblyFoldersEx", mmList)
                Case PageKindRequest.VS2008
                    AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\v2.0.50727\AssemblyFoldersEx", mmList)
                    AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\v3.5\AssemblyFoldersEx", mmList)
                Case PageKindRequest.VS2010
                    AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\v2.0.50727\AssemblyFoldersEx", mmList)
                    AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\v3.5\AssemblyFoldersEx", mmList)
                    AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\v4.0.30319\AssemblyFoldersEx", mmList)
                Case PageKindRequest.VS2012
                    AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\v2.0.50727\AssemblyFoldersEx", mmList)
                    AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\v3.5\AssemblyFoldersEx", mmList)
                    AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\v4.0.30319\AssemblyFoldersEx", mmList)
                    AddRegistryFolders(vApplication, "SOFTWARE\Microsoft\.NETFramework\v4.5.50709\AssemblyFoldersEx", mmList)
            End Select

            ' Add output folders of the projects
            Dim maProjects As List(Of ProjectInfo) = vApplication.SolutionManager.GetProjects(ExecutionFlags.Option1)
            ' When GetProjects returns Nothing, no project folders are added and the folders
            ' gathered so far are kept.
            If Not maProjects Is Nothing Then
                ' Each project contributes at most one folder, its output directory.
                For Each maProject As ProjectInfo In maProjects
                    Dim mwSubPath As String = maProject.GetOutputDirectory()
                    ' An empty output directory, or one that does not exist, is skipped, so only
                    ' existing project folders reach the search.
                    If mwSubPath <> "" AndAlso FileHelper.FolderExists(vApplication, mwSubPath, Definitions.FileOptions.None) Then
                        mmList.Add(mwSubPath)
                    End If
                Next
            End If
        Catch ex As Exception
            ' A non-fatal exception anywhere in the Try stops the collection at that point, but
            ' the folders gathered before it are still returned. For example, if reading the
            ' projects fails, the runtime and registry folders still come back.
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        ' The list may be empty but is never Nothing, which SearchAssemblies relies on only
        ' through its own Nothing check.
        Return mmList
    End Function

    ''' <summary>
    ''' Add items from a specific registry folder to the list
    ''' </summary>
    ''' <param name="vApplication"></param>
    ''' <param name="vRegistryPath"></param>
    ''' <param name="vList"></param>
    ''' <remarks></remarks>
    Private Shared Sub AddRegistryFolders(ByVal vApplication As AddInHost, ByVal vRegistryPath As String, ByVal vList As List(Of String))
        ' Each subkey under vRegistryPath is one entry whose string value is taken as a folder
        ' path; when GetSubKeyNames returns Nothing, no folder is added.
        Dim maSubPaths() As String = RegistryHelper.GetSubKeyNames(Microsoft.Win32.RegistryHive.LocalMachine, vRegistryPath)
        If Not maSubPaths Is Nothing Then
            For Each mwSubPath As String In maSubPaths
                ' The value is read from the subkey path built by joining vRegistryPath and the
                ' subkey name with a backslash.
                Dim mwFolder As String = RegistryHelper.ReadStringValue(vApplication, Microsoft.Win32.RegistryHive.LocalMachine, vRegistryPath & "\" & mwSubPath, "", "")
                ' Empty values and paths that do not exist on disk are dropped, so vList receives
                ' only existing folders.
                If Not mwFolder = "" Then
                    If FileHelper.FolderExists(vApplication, mwFolder, Definitions.FileOptions.None) Then
                        ' vList is the caller's own list and is extended in place, which is how
                        ' GetAssemblyFolders collects the results from several keys into one list.
                        vList.Add(mwFolder)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Load the assembly of Microsoft.VisualBasic.Collection (Microsoft.VisualBasic.dll)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetVisualBasicAssembly() As Reflection.Assembly
        ' Nothing is loaded from disk here: the assembly that defines
        ' Microsoft.VisualBasic.Collection is already referenced by this code, and
        ' GetAssemblyOfType returns it.
        Return GetAssemblyOfType(GetType(Microsoft.VisualBasic.Collection))
    End Function

    ''' <summary>
    ''' Load System.Type assembly (mscorlib.dll)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetCoreLibraryAssembly() As Reflection.Assembly
        ' Gives the assembly that defines System.Type, found the same way as in
        ' GetVisualBasicAssembly.
        Return GetAssemblyOfType(GetType(Type))
    End Function

    ''' <summary>
    ''' Load a specific assembly by its type
    ''' </summary>
    ''' <param name="vType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetAssemblyOfType(ByVal vType As Type) As Reflection.Assembly
        ' Stays Nothing if GetAssembly throws a non-fatal exception.
        Dim maSystem As Reflection.Assembly

        Try
            ' A Nothing vType makes GetAssembly throw ArgumentNullException, which is handled by
            ' the Catch below.
            maSystem = Reflection.Assembly.GetAssembly(vType)
        Catch ex As Exception
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        ' Nothing here means the lookup failed with a non-fatal exception.
        Return maSystem
    End Function

    ''' <summary>
    ''' Load a specific assembly by its full name
    ''' </summary>
    ''' <param name="vFullName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function LoadAssemblyByName(ByVal vFullName As String) As Reflection.Assembly
        ' Stays Nothing when the load fails.
        Dim mySystem As Reflection.Assembly

        Try
            ' Assembly.Load with a display name resolves the assembly by identity through the
            ' runtime's normal probing rather than by path, so a full name that gives version,
            ' culture and public key token asks for that exact assembly.
            mySystem = Reflection.Assembly.Load(vFullName)
        Catch ex As IO.FileNotFoundException
        Catch ex As Exception
            ' A missing assembly is swallowed silently by the FileNotFoundException Catch above,
            ' and other non-fatal failures are swallowed here; both leave the result Nothing.
            If FilterHelper.IsFatalException(ex) Then
                Throw
            End If
        End Try

        ' A Nothing result is what makes LoadReferencedAssembly fall back to the reference's file
        ' path.
        Return mySystem
    End Function

    ''' <summary>
    ''' Load the assembly of the specified project reference
    ''' </summary>
    ''' <param name="vReference">Project Reference object</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function LoadReferencedAssembly(ByVal vReference As ReferenceInfo, ByVal vReadBytes As Definitions.AssemblyPathKind) As Reflection.Assembly
        ' Starts Nothing, so a Nothing reference gives a Nothing result.
        Dim mqAssembli As Reflection.Assembly

        If Not vReference Is Nothing Then
            ' The strong name is tried first; the file path is used only if loading by name gives
            ' Nothing.
            If vReference.StrongName <> "" Then
                ' LoadAssemblyByName returns Nothing instead of throwing for a missing or failed
                ' load, which lets the path fallback below run.
                mqAssembli = LoadAssemblyByName(vReference.StrongName)
            End If

            ' Reached both when StrongName is empty and when loading by name failed. For example,
            ' a reference with StrongName "" and a full path goes straight to
            ' LoadAssemblyFromFile.
            If mqAssembli Is Nothing Then
                Dim mwFullName As String = vReference.GetPath(Definitions.NameKind.FullPath)
                ' An empty path leaves the result Nothing without touching the disk.
                If Not mwFullName = "" Then
                    ' vReadBytes is passed through, so the caller decides whether the file is
                    ' loaded from a byte copy or by path.
                    mqAssembli = LoadAssemblyFromFile(mwFullName, vReadBytes)
                End If
            End If
        End If

        ' Nothing means neither the strong name nor the path produced an assembly.
        Return mqAssembli
    End Function

    ''' <summary>
    ''' Fill the ComboBox with assemblies list
    ''' </summary>
    ''' <param name="vApplication"></param>
    ''' <param name="vCombo"></param>
    ''' <param name="vAssemblies">Optionaly, a list of assemblies to put in the combo. If noting is passed, the default list will be filled.</param>
    ''' <param name="vSearchType"></param>
    ''' <remarks></remarks>
    Friend Shared Sub PopulateComboBox(ByVal vApplication As AddInHost, _
        ByVal vCombo As Windows.Forms.ComboBox, _
        ByVal vAssemblies As List(Of LoadedAssembly), _
        ByVal vSearchType As Definitions.AssemblySearchType)

        ' Old items are cleared first, so the combo shows only this call's list.
        vCombo.Items.Clear()
        ' Sorting is turned off while items are added and turned back on at the end, so the items
        ' are sorted once, and FindStringExact below searches the unsorted items.
        vCombo.Sorted = False

        Dim mmList As List(Of LoadedAssembly)
        ' A Nothing or empty vAssemblies starts a fresh folder scan; vSearchType is used only in
        ' that case.
        If Not vAssemblies Is Nothing AndAlso vAssemblies.Count > 0 Then
            ' The caller's list is used as given; this method only reads it.
            mmList = vAssemblies
        Else
            ' Lorsque la liste d'assemblies est vide lors de l'initialisation, rechercher les assemblies par défaut pour mettre à jour la combo
            mmList = SearchAssemblies(vApplication, vSearchType)
        End If

        ' Create an item for each unique assembly
        For Each maAssembly In mmList
            ' FindStringExact compares each item's display text without regard to case, so two
            ' entries whose ToString differs only in case count as one, and the first entry added
            ' is kept. Every addition searches all the items already in the combo.
            If vCombo.FindStringExact(maAssembly.ToString()) = -1 Then
                ' The LoadedAssembly object itself is stored, so SelectedItem returns it and its
                ' ToString supplies the text shown.
                vCombo.Items.Add(maAssembly)
            End If
        Next

        ' Setting Sorted to True sorts the items already added alphabetically by their display
        ' text.
        vCombo.Sorted = True
    End Sub

End Class
