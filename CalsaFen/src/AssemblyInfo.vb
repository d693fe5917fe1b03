Imports System.Reflection
Imports System.Runtime.InteropServices

' Les informations générales relatives à un assembly dépendent de
' l'ensemble d'attributs suivant. Changez les valeurs de ces attributs pour modifier les informations
' associées à un assembly.

' Vérifiez les valeurs des attributs de l'assembly

<Assembly: AssemblyTitle("CalsaFen 7 VS")> 
<Assembly: AssemblyDescription("Add-in for Visual Studio 2005 to help project management, help managing VB code and more")> 
<Assembly: AssemblyCompany("Example Software")> 
<Assembly: AssemblyProduct("CalsaFen")> 
<Assembly: AssemblyCopyright("Copyright © Example Software 2005-2008")> 
<Assembly: AssemblyTrademark("")> 

<Assembly: ComVisible(False)> 

'Le GUID suivant est pour l'ID de la typelib si ce projet est exposé à COM
<Assembly: Guid("c5818bac-f867-4b02-a411-f7ec2395c73a")> 

' Les informations de version pour un assembly se composent des quatre valeurs suivantes :
'
'       Version principale
'       Version secondaire 
'       Numéro de build
'       Révision
'
' Vous pouvez spécifier toutes les valeurs ou indiquer les numéros de révision et de build par défaut 
' en utilisant '*', comme indiqué ci-dessous :

<Assembly: AssemblyVersion("7.0.0.0")> 
<Assembly: AssemblyFileVersion("7.0.0.0")> 
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("CalsaFen.Tests")> 
