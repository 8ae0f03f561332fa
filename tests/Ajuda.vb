<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' What the tests share: the settings file put back before each test, private members reached by
' name, a message loop that runs until a condition holds, and message boxes closed from aside.
Public MustInherit Class Teste
    Implements IDisposable

    Private Shared ReadOnly ConfigOriginal As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JalroDor.exe.config"))

    Public Sub New()
        File.WriteAllText(AppDomain.CurrentDomain.SetupInformation.ConfigurationFile, ConfigOriginal)
        JalroDor.ManutençãoDoAPPConfig.LimpaConfig()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
    End Sub

    Public Shared Sub Config(ParamArray pares As String())
        For i = 0 To pares.Length - 1 Step 2
            JalroDor.ManutençãoDoAPPConfig.CriaOuAlteraAPPConfig(pares(i), pares(i + 1))
        Next
    End Sub

    Public Shared Function Campo(ByVal obj As Object, ByVal nome As String) As Object
        Return obj.GetType().GetField(nome, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase).GetValue(obj)
    End Function

    Public Shared Function Chama(ByVal obj As Object, ByVal nome As String, ParamArray args As Object()) As Object
        Return obj.GetType().GetMethod(nome, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(obj, args)
    End Function

    ' Runs the message loop until the condition holds or the seconds run out.
    Public Shared Function Espera(ByVal condicao As Func(Of Boolean), Optional ByVal segundos As Double = 10) As Boolean
        Dim fim = DateTime.Now.AddSeconds(segundos)
        Do Until condicao()
            If DateTime.Now > fim Then Return False
            Application.DoEvents()
            Thread.Sleep(20)
        Loop
        Return True
    End Function

    ' Closes the next message box that opens, from another thread, and gives its text.
    Public Shared Function FechaMensagem() As Tasks.Task(Of String)
        Return Tasks.Task.Run(Function()
                                  Dim fim = DateTime.Now.AddSeconds(20)
                                  Do While DateTime.Now < fim
                                      Try
                                          For Each f As Form In Application.OpenForms
                                              If f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                                                  f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                                                  Return CStr(Campo(f, "msgbox_text"))
                                              End If
                                          Next
                                      Catch ex As InvalidOperationException
                                      End Try
                                      Thread.Sleep(50)
                                  Loop
                                  Return Nothing
                              End Function)
    End Function

    Public Shared ReadOnly Property Log As String
        Get
            Return Application.StartupPath + "\LogDoLeitor.txt"
        End Get
    End Property
End Class
