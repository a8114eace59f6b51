' Console output is redirected by the tests, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Helpers shared by the tests
Module TestHelpers
    ' Runs an action with Console.Out redirected and returns what was printed meanwhile
    Function Capture(action As Action) As String
        Dim original = Console.Out
        Dim writer As New StringWriter()
        Console.SetOut(writer)
        Try
            action()
        Finally
            Console.SetOut(original)
        End Try
        Return writer.ToString()
    End Function

    ' Polls a condition until it holds or the seconds run out
    Function WaitUntil(condition As Func(Of Boolean), seconds As Integer) As Boolean
        Dim deadline = DateTime.UtcNow.AddSeconds(seconds)
        While Not condition()
            If DateTime.UtcNow > deadline Then Return False
            Thread.Sleep(50)
        End While
        Return True
    End Function

    ' A tracker with the default tasks and the given completions of Exercise and Read a Book
    Function MakeTracker(Optional exercise As Integer = 0, Optional reading As Integer = 0) As HabitTracker
        Dim tracker As HabitTracker = Nothing
        Capture(Sub()
                    tracker = New HabitTracker()
                    For i = 1 To exercise
                        tracker.CompleteTask("Exercise")
                    Next
                    For i = 1 To reading
                        tracker.CompleteTask("Read a Book")
                    Next
                End Sub)
        Return tracker
    End Function

    ' An initialized simulator: RoadA 100, RoadB 150 and IntersectionAB 50, with 20 vehicles on RoadA
    Function MakeSimulator() As TrafficSimulator
        Dim sim As New TrafficSimulator()
        Capture(Sub() sim.InitializeSimulation())
        Return sim
    End Function

    ' Starts a simulator and waits until its ticks have filled RoadA, after which RoadA stays at 100
    Function FillRoadA(sim As TrafficSimulator) As TrafficSimulator
        Capture(Sub() sim.StartSimulation())
        Assert.True(WaitUntil(Function() sim.GetSimulationReport().Contains("RoadA: 100 vehicles"), 30))
        Return sim
    End Function

    ' One filled simulator for the tests that change none of its roads, vehicles or lights
    Friend ReadOnly Filled As New Lazy(Of TrafficSimulator)(Function() FillRoadA(MakeSimulator()))
End Module
