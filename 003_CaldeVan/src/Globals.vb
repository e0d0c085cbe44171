Imports System.IO
Imports System.Reflection

''' <summary>
''' The rows of the registration data, in the order CreateRegistryKeys writes them; also the
''' order of the six elements of the XML registration file.
''' </summary>
Friend Enum XMLRowNumber
    IsRegistered = 0
    HasRegisteredOnCYVETODatabase = 1
    UsesLeft = 2
    DaysLeft = 3
    RegistrationKey = 4
    RegisteredTo = 5
End Enum

''' <summary>
''' Globals shared by the registration classes and the wizard pages.
''' </summary>
Friend Module Globals
    Public gobjDataColl As New DataCollection
    ' The three copies of the registration data: the file an installer lays down beside the
    ' program, a hidden copy in the user's application data, and a registry key.
    Public gstrXMLFileLocation As String = Path.Combine(Path.GetDirectoryName([Assembly].GetExecutingAssembly.Location), "CYVETODetails.xml")
    Public gstrHiddenFileLocation As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData, Environment.SpecialFolderOption.Create), "CYVETODetails.dat")
    Public gstrRegistryLocation As String = "Software\CYVETO\Registration"
    Public gOrderFormSaveFileName As String = ""
    Public gfrmEncrypt As Registration
    ' Set when the user declined the agreement and the use counted at the start was given back.
    Public gbolIncreasedUsersUses As Boolean = False
    Public gbolUserAcceptedAgreement As Boolean = False
End Module
