' Stand-in for Marshal.ReleaseComObject, compiled into GNISExtract. There is no COM here: Mono's
' ReleaseComObject throws for the ArcObjects stand-in's cursors, which are plain .NET objects.
' A type of the project's own source binds before the framework's, so the calls in
' GnisExtractData.vb reach this one: it disposes what can be disposed and answers 0.
Namespace Global.System.Runtime.InteropServices

    Friend NotInheritable Class Marshal

        Public Shared Function ReleaseComObject(ByVal o As Object) As Integer
            Dim disposable As IDisposable = TryCast(o, IDisposable)
            If disposable IsNot Nothing Then disposable.Dispose()
            Return 0
        End Function

    End Class

End Namespace
