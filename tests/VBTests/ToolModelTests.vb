Imports SELBETIX.Core.ViewModels.ToolsModels
Imports Xunit

Public Class ToolModelTests

    <Fact>
    Public Sub AFractionalPositionReadsBackAsSet()
        ' XPositon and YPositon, spelled as declared, must return fractional and negative values
        ' unchanged.
        Dim tool As New ToolModel() With {.XPositon = 12.5, .YPositon = -3.25}

        Assert.Equal(12.5, tool.XPositon)
        Assert.Equal(-3.25, tool.YPositon)
    End Sub

End Class
