' Tests of the TrafficSimulator jobs
Public Class TrafficSimulatorTests
    ' The loop counts vehicles, toggles the light and reports congestion, and goes on after a collection
    <Fact>
    Sub RunsAndResetsSimulation()
        Dim sim = MakeSimulator()
        Dim printed = Capture(Sub()
                                  sim.StartSimulation()
                                  GC.Collect()
                                  GC.WaitForPendingFinalizers()
                                  ' RoadA passes 50 on the third tick.
                                  Assert.True(WaitUntil(Function() sim.IsRoadCongested("RoadA"), 20))
                                  Thread.Sleep(1500)
                              End Sub)
        Assert.Contains("Simulation started. Updating every second...", printed)
        Assert.Contains("Vehicle20 moved to RoadA.", printed)
        Assert.Contains("IntersectionAB is now Green.", printed)
        Assert.Contains("Congestion detected on RoadA.", printed)

        Dim idle = MakeSimulator()
        Capture(Sub() idle.ResetSimulation())
        Assert.Equal(0, idle.GetTotalVehicles())
        Assert.Equal("None", idle.FindLeastCongestedRoad())
        Capture(Sub() idle.InitializeSimulation())
        Assert.Equal(20, idle.GetTotalVehicles())
    End Sub

    ' Vehicles join existing roads only, and unknown IDs are reported
    <Fact>
    Sub AddsAndRemovesVehicles()
        Dim sim = MakeSimulator()
        Dim printed = Capture(Sub()
                                  sim.AddVehicle("Car1", "RoadB")
                                  sim.AddVehicle("Car2", "Nowhere")
                                  sim.RemoveVehicle("Vehicle1")
                                  sim.RemoveVehicle("Ghost")
                              End Sub)
        Assert.Contains("Car1 added to RoadB.", printed)
        Assert.Contains("Error: Nowhere does not exist.", printed)
        Assert.Contains("Vehicle1 removed from simulation.", printed)
        Assert.Contains("Error: Ghost not found.", printed)
        Assert.Equal(20, sim.GetTotalVehicles())

        ' Vehicles come and go while the ticks run through them.
        Dim running = MakeSimulator()
        Capture(Sub()
                    For i = 1 To 5000
                        running.AddVehicle($"Car{i}", "RoadB")
                    Next
                    running.StartSimulation()
                    Dim deadline = DateTime.UtcNow.AddSeconds(3)
                    While DateTime.UtcNow < deadline
                        running.AddVehicle("Extra", "RoadA")
                        running.RemoveVehicle("Extra")
                        Thread.Sleep(1)
                    End While
                End Sub)
        Assert.Equal(5020, running.GetTotalVehicles())
    End Sub

    ' With RoadA full, RoadA is congested and the other roads are empty
    <Fact>
    Sub ReportsRoadAndLightStatus()
        Dim sim = Filled.Value
        Assert.Equal(100 / 3, sim.GetAverageVehiclesPerRoad(), 6)
        Assert.True(sim.IsRoadCongested("RoadA"))
        Assert.False(sim.IsRoadCongested("RoadB"))
        Assert.False(sim.IsRoadCongested("Nowhere"))
        Assert.Contains(sim.GetTrafficLightStatus("IntersectionAB"), {"Green", "Red"})
        Assert.Equal("Unknown", sim.GetTrafficLightStatus("Nowhere"))
        Assert.True(sim.IsSystemUnderHeavyTraffic())
        Assert.False(New TrafficSimulator().IsSystemUnderHeavyTraffic())
        Assert.Equal("RoadB", sim.FindLeastCongestedRoad())
        Assert.Equal("IntersectionAB", sim.FindMostCongestedRoad())
        Assert.Equal("None", New TrafficSimulator().FindMostCongestedRoad())
    End Sub

    ' The reports read RoadA full at 100 and the other roads empty
    <Fact>
    Sub ReportsTraffic()
        Dim sim = Filled.Value
        Dim report = sim.GetSimulationReport()
        Assert.Contains("Total Vehicles: 20", report)
        Assert.Contains("Average Vehicle Count: 33.33", report)
        Assert.Matches("IntersectionAB: (Green|Red)", report)
        Dim emissions = 0.0
        Dim dashboard = ""
        Dim printed = Capture(Sub()
                                  emissions = sim.CalculateCarbonEmissions()
                                  dashboard = sim.GenerateTrafficDashboard()
                              End Sub)
        Assert.Equal(20.0, emissions, 6)
        Assert.Contains("Total CO2 emissions: 20.00 kg", printed)
        Assert.Contains("Current Weather: Clear", dashboard)
        Assert.Contains("Most Congested Road: IntersectionAB", dashboard)
        Assert.Contains("Environmental Impact: 20.00 kg CO2", dashboard)
        Assert.Contains("RoadA: 100.00% density", sim.GenerateTrafficDensityHeatmap())
        Assert.Contains("RoadA: Satisfaction 0.00%", sim.GenerateDriverSatisfactionHeatmap())
        Assert.Equal({"Anomaly detected on RoadA: Vehicle count 100 exceeds average."}, sim.DetectTrafficAnomalies())
        ' 100 vehicles in and no room left: 100 / 101.
        Assert.Equal(100 / 101 * 100, sim.CalculateRoadFlowEfficiency()("RoadA"), 6)
        Assert.Empty(sim.PredictRoadMaintenanceNeeds())
    End Sub

    ' Travel times count the vehicles ahead, and congested vehicles move to a road with room
    <Fact>
    Sub EstimatesTravelAndRoutes()
        Dim sim = FillRoadA(MakeSimulator())
        Assert.Equal(200, sim.EstimateTravelTime("Vehicle1"))
        Assert.Equal(-1, sim.EstimateTravelTime("Ghost"))
        Assert.Equal(200, sim.PredictTravelTimeWithWeather("Vehicle1"))
        Assert.Equal("RoadB", sim.SuggestAlternateRoute("Vehicle1"))
        ' The direct edge to the full-lane intersection costs 10; through RoadB it costs 2.
        Assert.Equal("Optimized route from RoadA to IntersectionAB: Distance 2", sim.OptimizeRouteForRegion("RoadA", "IntersectionAB"))
        Dim result = ""
        Dim printed = Capture(Sub() result = sim.RerouteVehiclesDuringCongestion())
        Assert.Equal("Rerouted 20 vehicles due to congestion.", result)
        Assert.Contains("Vehicle1 rerouted from RoadA to RoadB.", printed)
    End Sub

    ' Adverse weather cuts road capacity by a quarter, which brings congestion forward
    <Fact>
    Sub ChangesWeather()
        Dim sim = MakeSimulator()
        ' Repeated draws cut a clear day's capacity once and restore it once.
        Dim printed = Capture(Sub()
                                  For i = 1 To 20
                                      sim.SimulateWeather()
                                  Next
                              End Sub)
        Dim weather = Text.RegularExpressions.Regex.Match(printed, "Weather changed to (\w+)\.", Text.RegularExpressions.RegexOptions.RightToLeft).Groups(1).Value
        Assert.Contains(weather, {"Rain", "Snow", "Fog", "Clear"})
        Dim dashboard = ""
        Capture(Sub() dashboard = sim.GenerateTrafficDashboard())
        Assert.Contains($"Current Weather: {weather}", dashboard)
        ' 200 predicted vehicles exceed 80% of the cut capacity (225), not of a clear day's (300 or more).
        Assert.Equal(weather <> "Clear", sim.PredictCongestion(90))
        ' 178 predicted vehicles stay within 80% of even the cut capacity.
        Assert.False(sim.PredictCongestion(79))
    End Sub

    ' An emergency vehicle frees a place on its road; one on a closed road finds it full
    <Fact>
    Sub PrioritizesEmergencyVehicles()
        Dim sim = FillRoadA(MakeSimulator())
        Dim printed = Capture(Sub()
                                  sim.AddEmergencyVehicle("Fire1", "RoadB")
                                  sim.AddEmergencyVehicle("Ghost", "Nowhere")
                              End Sub)
        Assert.Contains("Emergency vehicle Fire1 added to RoadB.", printed)
        Assert.Contains("Error: Nowhere does not exist.", printed)
        Assert.False(sim.CheckEmergencyCongestion())

        ' Closed, RoadA stays at 100 vehicles whatever the ticks do.
        Capture(Sub()
                    sim.CloseRoad("RoadA", 600)
                    sim.AddEmergencyVehicle("Ambulance1", "RoadA")
                End Sub)
        Assert.True(sim.CheckEmergencyCongestion())
        printed = Capture(Sub() sim.PrioritizeEmergencyVehicles())
        Assert.Contains("Ambulance1 prioritized on RoadA.", printed)
        Assert.DoesNotContain("Fire1 prioritized", printed)
        Assert.Contains("RoadA: 99 vehicles", sim.GetSimulationReport())
        Assert.Single(sim.PredictRoadMaintenanceNeeds())
    End Sub

    ' Accidents are logged, the light ones resolved, and they raise the road's risk
    <Fact>
    Sub HandlesAccidents()
        Dim sim = Filled.Value
        Dim impact = 0.0
        Dim risk = 0.0
        Dim printed = Capture(Sub()
                                  sim.ReportAccident("Vehicle1", "RoadA", 4)
                                  sim.ReportAccident("Vehicle2", "RoadB", 1)
                                  sim.ResolveAccidentReport()
                                  impact = sim.CalculateSafetyIndicator(New With {.RoadID = "RoadA", .Severity = 4})
                                  risk = sim.CalculateAccidentRisk("RoadA")
                              End Sub)
        Assert.Contains("Accident logged: Vehicle Vehicle1 on RoadA with severity 4.", printed)
        Assert.Contains("Resolved accident involving Vehicle2 on RoadB.", printed)
        Assert.Contains("Ongoing accident involving Vehicle1 on RoadA.", printed)
        Assert.Equal(80, impact, 6)
        ' A full road weighs 0.6 and its open report 0.2.
        Assert.Equal(0.8, risk, 6)
        Assert.Equal(0, sim.CalculateAccidentRisk("RoadB"), 6)
        printed = Capture(Sub() risk = sim.CalculateAccidentRisk("Nowhere"))
        Assert.Equal(-1, risk)
        Assert.Contains("Error: Road Nowhere not found.", printed)
    End Sub

    ' Light timings follow the optimization and the traffic, and queues the red share of the waiting vehicles
    <Fact>
    Sub TimesTrafficLights()
        Dim sim = MakeSimulator()
        Dim queue = 0
        Dim printed = Capture(Sub()
                                  For i = 1 To 5
                                      sim.AddVehicle($"Cross{i}", "IntersectionAB")
                                  Next
                                  ' 5 vehicles waiting and 20 of 50 seconds red.
                                  queue = sim.PredictQueueLength("IntersectionAB")
                                  Assert.Equal(-1, sim.PredictQueueLength("Nowhere"))
                              End Sub)
        Assert.Equal(2, queue)
        Assert.Contains("Predicted queue length at IntersectionAB: 2", printed)
        Assert.Contains("Error: Traffic light Nowhere not found.", printed)
        Assert.Equal(60, sim.SimulateTollBoothCongestion(), 6)
        Capture(Sub() sim.EnableAIOptimization())
        Assert.Equal(36 / 52 * 100, sim.SimulateTollBoothCongestion(), 6)
        Capture(Sub() sim.DisableAIOptimization())
        Assert.Equal(60, sim.SimulateTollBoothCongestion(), 6)

        Dim optimized = True
        printed = Capture(Sub() optimized = sim.OptimizeTrafficLightTimings())
        Assert.False(optimized)
        Assert.Contains("Traffic light timings optimized: No changes", printed)
        FillRoadA(sim)
        printed = Capture(Sub() optimized = sim.OptimizeTrafficLightTimings())
        Assert.True(optimized)
        Assert.Contains("Traffic light timings optimized: Success", printed)
        Assert.True(sim.SimulateTollBoothCongestion() > 60)
    End Sub

    ' A closed road reopens at the capacity it had; an expansion leaves the road as it was
    <Fact>
    Sub ClosesAndExpandsRoads()
        Dim sim = MakeSimulator()
        Dim printed = Capture(Sub()
                                  sim.CloseRoad("RoadB", 3)
                                  sim.CloseRoad("Nowhere", 1)
                              End Sub)
        Assert.Contains("RoadB closed for 3 seconds.", printed)
        Assert.Contains("Error: Road Nowhere does not exist.", printed)
        ' 220 predicted vehicles exceed 80% of 150 while RoadB is closed, and not of 300 once it holds 150 again.
        Assert.True(sim.PredictCongestion(100))
        Assert.True(WaitUntil(Function() Not sim.PredictCongestion(100), 20))
        Assert.Equal("Simulated expansion of RoadA: Congestion before=False, after=False", sim.SimulateRoadExpansion("RoadA", 50))
        Assert.Equal("Error: Road Nowhere does not exist.", sim.SimulateRoadExpansion("Nowhere", 50))
        Assert.False(sim.PredictCongestion(100))
    End Sub

    ' Every driver is alerted, and peak hours add two vehicles
    <Fact>
    Sub AlertsDriversAndDetectsPeakHours()
        Dim sim = MakeSimulator()
        Dim printed = Capture(Sub() sim.NotifyDrivers("Jam ahead"))
        Assert.Equal(20, Text.RegularExpressions.Regex.Matches(printed, "Alert to Vehicle\d+: Jam ahead").Count)
        Dim peak = {7, 8, 17, 18}.Contains(DateTime.Now.Hour)
        printed = Capture(Sub() sim.DetectPeakHours())
        Assert.Contains(If(peak, "Peak hour detected.", "Off-peak hour detected."), printed)
        Assert.Equal(If(peak, 22, 20), sim.GetTotalVehicles())
    End Sub

    ' The what-if predictions scale the fleet and the counted vehicles
    <Fact>
    Sub PredictsWhatIf()
        Dim sim = Filled.Value
        Assert.False(sim.PredictCongestion(5))
        Assert.True(sim.PredictCongestion(200))
        Assert.Equal(26, sim.PredictSeasonalTraffic("Winter"))
        Assert.Equal(18, sim.PredictSeasonalTraffic("summer"))
        Assert.Equal(22, sim.PredictSeasonalTraffic("fall"))
        Assert.Equal(20, sim.PredictSeasonalTraffic("monsoon"))
        Dim transport = 0.0
        Dim tolls As Dictionary(Of String, Integer) = Nothing
        Dim autonomous = 0.0
        Dim printed = Capture(Sub()
                                  transport = sim.SimulatePublicTransportImpact(10)
                                  tolls = sim.SimulateTollImpactOnCongestion(25)
                                  autonomous = sim.SimulateAutonomousVehiclesImpact(50)
                              End Sub)
        ' At most a fifth of the fleet is replaced.
        Assert.Equal(20, transport, 6)
        Assert.Equal(25, tolls("RoadA"))
        Assert.Equal(0, tolls("RoadB"))
        Assert.Equal(50, autonomous, 6)
        Assert.Contains("Public transport reduced private vehicles by 20.00%", printed)
        Assert.Contains("Toll impact on RoadA: Reduced 25 vehicles", printed)
        Assert.Contains("Autonomous vehicles improved traffic efficiency by 50.00%", printed)
    End Sub
End Class
