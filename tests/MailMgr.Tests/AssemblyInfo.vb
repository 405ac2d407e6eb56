' The program's shared state (AppCommon, the INI file) allows one running window at a time.
<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: Xunit.TestCollectionOrderer("MailMgr.Tests.MainWindowFirst", "MailMgr.Tests")>

Namespace MailMgr.Tests

    ''' <summary>
    ''' The classes in one order, the main window's first: after the send and receive tests, Mono's
    ''' first web request in the process (the update check) can stall until its time-out.
    ''' </summary>
    Public Class MainWindowFirst
        Implements Xunit.ITestCollectionOrderer

        Public Function OrderTestCollections(ByVal collections As IEnumerable(Of Xunit.Abstractions.ITestCollection)) As IEnumerable(Of Xunit.Abstractions.ITestCollection) Implements Xunit.ITestCollectionOrderer.OrderTestCollections
            Return collections.OrderBy(Function(c) If(c.DisplayName.EndsWith(".MainWindowTests"), 0, 1)).ThenBy(Function(c) c.DisplayName)
        End Function

    End Class

End Namespace
