''' <summary>
''' Lists the jobs the connection dialog can be opened for, each with a fixed value; zero means not
''' yet set.
''' </summary>
<Reflection.Obfuscation(Feature:="-rename")>
Public Enum ConnectDialogMode
   NotInitialized = 0
   ConnectDB = 1
   PublishWizard = 2
   ChangeConnection = 3
   ConfigureQuery = 4
   ConfigureQueryList = 5
   ConfigureHttpQuery = 6
   ManageFramework = 7
   MakeFrameworkWorkbook = 8
   LogOnHttpQuery = 9
   MergeWizard = 10
   ConnectPivotDB = 11
End Enum
