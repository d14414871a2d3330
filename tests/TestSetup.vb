Imports Xunit.Abstractions
Imports Xunit.Sdk

' Windows Forms, the registry and the library's shared state are process-wide: tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestFramework("Tests.WindowsFolderFramework", "Tests")>

''' <summary>
''' Windows always has its folder and System32: before any test touches the library, the run gets
''' one in the tests' output folder, which the native stand-in answers from WINDIR.
''' </summary>
Public NotInheritable Class WindowsFolderFramework
    Inherits XunitTestFramework

    Public Shared ReadOnly Folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Windows")

    Public Sub New(ByVal sink As IMessageSink)
        MyBase.New(sink)
        Directory.CreateDirectory(Path.Combine(Folder, "System32"))
        Environment.SetEnvironmentVariable("WINDIR", Folder)
    End Sub
End Class
