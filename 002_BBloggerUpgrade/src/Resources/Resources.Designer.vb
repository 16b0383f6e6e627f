Option Strict On
Option Explicit On


Namespace My.Resources

    '''<summary>
    '''  The texts of the window, one class a language; GetResource picks the class.
    '''</summary>
    Friend Class ResourceIT
        Friend Shared ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("BBloggerUpgrade.ResourceIT", GetType(ResourceIT).Assembly)
    End Class

    Friend Class ResourceEN
        Friend Shared ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("BBloggerUpgrade.ResourceEN", GetType(ResourceEN).Assembly)
    End Class

    Friend Class ResourceSP
        Friend Shared ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("BBloggerUpgrade.ResourceSP", GetType(ResourceSP).Assembly)
    End Class

    Friend Class ResourceGE
        Friend Shared ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("BBloggerUpgrade.ResourceGE", GetType(ResourceGE).Assembly)
    End Class

    Friend Class ResourceFR
        Friend Shared ReadOnly Property ResourceManager As New Global.System.Resources.ResourceManager("BBloggerUpgrade.ResourceFR", GetType(ResourceFR).Assembly)
    End Class

End Namespace
