Imports Xunit

Public Class FunzioniComuniTests

    <Fact>
    Public Sub Placeholder()
        Assert.True(True)
    End Sub

End Class
