''' <summary>
''' Runs Interprete on a worker task and fails unless it returns within five seconds.
''' </summary>
Public Class ParserTests
    <Fact>
    Public Sub Interprete_ReturnsForARule()
        Dim lo_Task As Task = Task.Run(Sub() Call New MenuTree.to900_Parser().Interprete("function Summe ( a b )", ""))

        Assert.True(lo_Task.Wait(5000), "Interprete did not return")
    End Sub
End Class
