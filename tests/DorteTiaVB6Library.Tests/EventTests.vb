Imports DorteTia.VB6Library.Events
Imports Xunit

''' <summary>
''' Declares three event shapes: a ByRef integer, an integer, and no arguments. Through
''' IVB6Component it reports the name "counter" and Index -1.
''' </summary>
Public Class Counter
    Implements IVB6Component

    Public Event Change As VB6ByrefIntegerEventHandler
    Public Event Tick As VB6IntegerEventHandler
    Public Event Silent As VB6EventHandler

    Public ReadOnly Property Parent As Object Implements IVB6Component.Parent
    Public Property Name As String = "counter" Implements IVB6Component.Name
    Public ReadOnly Property Index As Short = -1 Implements IVB6Component.Index

    Public Sub RaiseTick(value As Integer)
        RaiseEvent Tick(value)
    End Sub

    ''' <summary>
    ''' Returns the argument after the handlers run, so a caller sees what a ByRef handler wrote.
    ''' </summary>
    Public Function RaiseChange(value As Integer) As Integer
        RaiseEvent Change(value)
        Return value
    End Function
End Class

Public Class EventTests
    ''' <summary>
    ''' OnChange is wired through Handles, so any Change raised on source sets its ByRef argument to
    ''' 42.
    ''' </summary>
    Private WithEvents source As New Counter

    Private Sub OnChange(ByRef value As Integer) Handles source.Change
        value = 42
    End Sub

    <Fact>
    Public Sub RaiseRunsTheHandlerAndReturnsByRefValues()
        Dim x As Integer = 1
        ' The dispatcher finds the event by name and passes x by reference, so the handler's 42
        ' reaches x.
        VB6ByrefIntegerEventDispatcher.Raise(source, "Change", x)
        Assert.Equal(42, x)
        ' An event that nobody handles raises nothing, nor does one the component doesn't declare.
        VB6EventDispatcher.Raise(source, "Silent")
        VB6Utils.DispatchEvent(source, "Nope", 1)
    End Sub

    <Fact>
    Public Sub NotifierCanCancelAndSeesEachEvent()
        Dim seen As New List(Of String)
        ' The before handler cancels when the first argument is 0. For x = 0 the handler never
        ' runs, x stays 0, and the after handler sees nothing. For x = 1 the after handler sees
        ' the value the handler wrote, hence only "Change=42".
        Dim before As NotifyEventHandler = Sub(e) e.Cancel = CInt(e.Arguments(0)) = 0
        Dim after As NotifyEventHandler = Sub(e) seen.Add(e.EventName & "=" & CStr(e.Arguments(0)))
        AddHandler VB6EventNotifier.BeforeControlEvent, before
        AddHandler VB6EventNotifier.AfterControlEvent, after
        VB6EventNotifier.Enable()
        Try
            Dim x As Integer = 0
            VB6ByrefIntegerEventDispatcher.Raise(source, "Change", x)
            Assert.Equal(0, x)
            x = 1
            VB6ByrefIntegerEventDispatcher.Raise(source, "Change", x)
            Assert.Equal(42, x)
            Assert.Equal({"Change=42"}, seen)
        Finally
            ' The notifier and its events are shared, so disabling and unsubscribing happen even
            ' when an assertion fails.
            VB6EventNotifier.Disable()
            RemoveHandler VB6EventNotifier.BeforeControlEvent, before
            RemoveHandler VB6EventNotifier.AfterControlEvent, after
        End Try
        Assert.False(VB6EventNotifier.IsEnabled)
    End Sub

    <Fact>
    Public Sub ExtenderRaisesObjectEventWithTheParameters()
        InitializeLibrary(Nothing, Nothing, "help.chm", 0, 0)
        Dim counter As New Counter
        ' The extender turns each of the counter's events into ObjectEvent. EventParameters(1) is
        ' the first parameter. Setting the parameter named "value" flows back into the ByRef
        ' argument, so RaiseChange returns 7 and both events are seen.
        Dim extender As New VB6VBControlExtender(counter)
        Dim events As New List(Of String)
        AddHandler extender.ObjectEvent, Sub(info)
                                             Dim parameter As VB6EventParameter = info.EventParameters(1)
                                             events.Add(info.Name & ":" & parameter.Name & "=" & CStr(parameter.Value))
                                             If info.Name = "Change" Then info.EventParameters("value").Value = 7
                                         End Sub
        counter.RaiseTick(5)
        Assert.Equal({"Tick:value=5"}, events)
        Assert.Equal(7, counter.RaiseChange(1))
        Assert.Equal(2, events.Count)
    End Sub
End Class
