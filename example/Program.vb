' Shows a caller using both classes of the library
Module Program
    ' Tracks a few tasks, then runs the traffic simulation for three seconds
    Sub Main()
        Dim tracker As New HabitTracker()
        tracker.AddTask("Stretch")
        tracker.CompleteTask("Stretch")
        tracker.CompleteTask("Exercise")
        tracker.CompleteTask("Exercise")
        Console.WriteLine(tracker.GenerateDashboardSummary())

        Dim simulator As New TrafficSimulator()
        simulator.InitializeSimulation()
        simulator.StartSimulation()
        Threading.Thread.Sleep(3000)
        Console.WriteLine(simulator.GetSimulationReport())
    End Sub
End Module
