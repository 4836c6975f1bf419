' Abstract base for rules that check a block adapter against a cycle adapter, returning a Boolean
' and taking a ByRef StringBuilder for message text.
Imports System.Text
Imports log4net


Public MustInherit Class BaseRule

    Public MustOverride Function VerifyBlockCyclesConnection(ByVal blockAdapterItem As BlockAdapter, ByVal cycleAdapterItem As CycleAdapter, ByRef message As StringBuilder) As Boolean

    Protected Sub New()
    End Sub

    Private _log As ILog = Solrato.LogManagement.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

End Class
