Imports SELBETIX.Core.ViewModels
Imports Xunit

Public Class RecentFilesTests

    ' The recent list the program saves on exit and reopens from keeps five paths,
    ' newest first once full, and a path already listed is not added again.
    <Fact>
    Public Sub RecentListKeepsFivePathsAndPutsANewOneFirstWhenFull()
        Dim vm As New MainViewModel()
        For Each p In {"a.selbetix", "b.selbetix", "c.selbetix", "d.selbetix", "e.selbetix", "b.selbetix", "f.selbetix"}
            vm.AddToRecent(p)
        Next
        Assert.Equal({"f.selbetix", "a.selbetix", "b.selbetix", "c.selbetix", "d.selbetix"}, vm.RecentList.ToArray())
    End Sub

End Class
