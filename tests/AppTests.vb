Imports System.Drawing
Imports System.Reflection

''' <summary>
''' Each Bitmap property of the flag resources is loaded; exactly 22 are expected, and each must
''' give a non-null image.
''' </summary>
Public Class AppTests

    <Fact>
    Public Sub EveryFlagLoadsAndSettingsHaveOneDefault()
        Dim flags = GetType(Global.My.Resources.ResFlag).GetProperties(BindingFlags.Static Or BindingFlags.NonPublic).
            Where(Function(p) p.PropertyType Is GetType(Bitmap)).ToList()
        Assert.Equal(22, flags.Count)
        For Each flag In flags
            Assert.True(flag.GetValue(Nothing) IsNot Nothing, flag.Name)
        Next
        ' Default must hand back the same instance on every read.
        Assert.Same(Global.My.MySettings.Default, Global.My.MySettings.Default)
    End Sub

End Class
