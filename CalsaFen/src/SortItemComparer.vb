''' <summary>
''' Orders items by the priority of the rule they match, then by that rule's criterion.
''' </summary>
Friend Class SortItemComparer
    Implements IComparer(Of SortItem)

    Private m_Options As SortOptionsBase

    Friend Sub New(ByVal SortOptions As SortOptionsBase)
        Me.m_Options = SortOptions
    End Sub

    ''' <summary>
    ''' With the negation below the order is ascending: F1 &lt; F2 gives -1, so the lower level
    ''' sorts first. Example: levels 2 and 5 give -1.
    ''' </summary>
    Private Function ComparePriorities(ByVal F1 As Integer, ByVal F2 As Integer) As Integer
        Dim I As Integer

        If F1 < F2 Then
            I = 1
        ElseIf F1 > F2 Then
            I = -1
        Else
            I = 0
        End If

        I = -I
        Return I
    End Function

    ''' <summary>
    ''' A matched item gets its rule's Level. An unmatched item gets Integer.MaxValue and sorts
    ''' after all matched ones, except the head of a file, which sorts before everything: its
    ''' Option statements (kind Other), then its imports statements, then its attributes.
    ''' </summary>
    Private Function GetRulePriority(ByVal D As SortItem, ByVal Obj As TextChildCodeElement) As Integer
        Dim Res As Integer

        If Obj Is Nothing Then
            Res = Integer.MaxValue

            If TypeOf D.Source Is CodeModelItem Then
                Select Case CType(D.Source, CodeModelItem).GetKind
                    Case AddInSupport.DeclarationKind.Other
                        Res = Integer.MinValue
                    Case AddInSupport.DeclarationKind.ImportStatement
                        Res = Integer.MinValue + 1
                    Case AddInSupport.DeclarationKind.Attribute
                        Res = Integer.MinValue + 2
                End Select
            End If
        Else
            Res = Obj.Index
        End If

        Return Res
    End Function

    ''' <summary>
    ''' Names are compared ignoring case; equal names fall back to comparing text taken from each
    ''' SortName.
    ''' </summary>
    Private Function CompareNames(ByVal F1 As SortItem, ByVal F2 As SortItem) As Integer
        Dim I As Integer
        Dim Uc1 As String
        Dim Uc2 As String

        I = CaseInsensitiveComparer.CompareIgnoreCase(F1.Name, F2.Name)

        If I = 0 Then
            Uc1 = StringHelpers.TextAfterFirst(F1.SortName, F1.Name, Definitions.NotFoundBehavior.WithoutModuleName, StringComparison.InvariantCulture)
            Uc2 = StringHelpers.TextAfterFirst(F2.SortName, F2.Name, Definitions.NotFoundBehavior.WithoutModuleName, StringComparison.InvariantCulture)
            I = CaseInsensitiveComparer.CompareIgnoreCase(Uc1, Uc2)
        End If

        Return I
    End Function

    Private Function Compare( _
        ByVal Declaration1 As SortItem, _
        ByVal Declaration2 As SortItem _
        ) As Integer Implements IComparer(Of SortItem).Compare

        Dim I As Integer
        Dim Obj1, Obj2 As TextChildCodeElement
        Dim F1, F2, F3, F4 As Integer
        Dim TypeName1 As String = ""
        Dim TypeName2 As String = ""
        Dim EmSortBy As AddInSupport.SortingCriteria

        ' An item compares equal to itself without any rule lookup.
        If Object.ReferenceEquals(Declaration1, Declaration2) Then
            I = 0

        Else
            Obj1 = Me.m_Options.FindMatchingRule(Declaration1)
            F1 = Me.GetRulePriority(Declaration1, Obj1)

            Obj2 = Me.m_Options.FindMatchingRule(Declaration2)
            F2 = Me.GetRulePriority(Declaration2, Obj2)

            '1- The top priority is the priority of the matching rule.
            I = Me.ComparePriorities(F1, F2)

            If I = 0 Then
                '2- If neither item matches a rule, sorting by name
                If F1 = Integer.MaxValue Then
                    I = Me.CompareNames(Declaration1, Declaration2)
                Else
                    '3- Both items match a rule, finding what sort by
                    EmSortBy = AddInSupport.SortingCriteria.SortByNameWithoutPrefixSuffixAndAttributes
                    ' Two head items of a kind (imports, Option statements, attributes) share a priority and have no rule, so Obj1 is
                    ' Nothing and the ByName default stays.
                    If Obj1 IsNot Nothing Then EmSortBy = Obj1.SortingCriteria

                    Select Case EmSortBy

                        Case AddInSupport.SortingCriteria.SortByNameWithoutPrefixSuffixAndAttributes
                            '3.a- The sorting key is the name
                            I = Me.CompareNames(Declaration1, Declaration2)

                        Case AddInSupport.SortingCriteria.SortByTypeRef
                            '3.b- The sorting key is the type, then the name
                            If TypeOf Declaration1.Source Is CodeModelItem Then
                                TypeName1 = CType(Declaration1.Source, CodeModelItem).GetRawTypeString
                            End If

                            If TypeOf Declaration2.Source Is CodeModelItem Then
                                TypeName2 = CType(Declaration2.Source, CodeModelItem).GetRawTypeString
                            End If

                            ' An item whose source isn't a CodeModelItem compares with an empty
                            ' type string.
                            I = CaseInsensitiveComparer.CompareIgnoreCase(TypeName1, TypeName2)

                            If I = 0 Then
                                I = Me.CompareNames(Declaration1, Declaration2)
                            End If

                        Case AddInSupport.SortingCriteria.SortByExistingOrder
                            '3.c- The sorting key is the start line
                            F3 = Declaration1.StartLine
                            F4 = Declaration2.StartLine
                            I = FilterHelper.CompareInts(F3, F4)

                    End Select
                End If
            End If

        End If

        Return I
    End Function

    '<summary>The options used to sort the variables.</summary>
    Friend ReadOnly Property Options() As SortOptionsBase
        Get
            Return Me.m_Options
        End Get
    End Property
End Class
