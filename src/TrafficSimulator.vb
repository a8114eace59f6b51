' Runs a tick-based traffic simulation over in-memory roads, vehicles and lights, and offers many
' query and what-if methods that read or adjust the same state. InitializeSimulation seeds three
' roads, one light and twenty vehicles. StartSimulation then fires UpdateSimulation every second
' on the thread pool; each tick raises road tallies, steps each light and logs congestion.
' Vehicles, lights and accidents refer to roads by their string key, so indexer lookups on a key
' that is gone throw KeyNotFoundException. Only the tick, AddVehicle, RemoveVehicle and
' ResetSimulation take the lock on the vehicle list.
Imports System.Text

Public Class TrafficSimulator
    ' List of vehicles in the simulation
    Private Vehicles As New List(Of VehicleInfo)

    ' Dictionary of roads and their capacities
    Private Roads As New Dictionary(Of String, RoadInfo)

    ' Traffic lights and their timings
    Private TrafficLights As New Dictionary(Of String, TrafficLight)

    ' Congestion threshold
    Private CongestionThreshold As Integer = 50 ' Example threshold

    ' Emergency vehicle priority system
    Private EmergencyVehicles As New Dictionary(Of String, Object)

    ' Weather conditions affecting traffic
    Private WeatherConditions As String = "Clear"

    ' Accident report system
    Private AccidentReports As New List(Of Object)

    ' AI-based traffic optimization
    Private OptimizationEnabled As Boolean = False

    ' Timer that drives the simulation loop, kept here so it lives as long as the simulator
    Private SimulationTimer As System.Threading.Timer

    ' Initialize the simulation environment
    Public Sub InitializeSimulation()
        ' Dictionary.Add throws ArgumentException on an existing key, so calling this twice
        ' without ResetSimulation in between fails here. SimulateWeather and CloseRoad later scale
        ' or save the capacities 100, 150 and 50.
        Roads.Add("RoadA", New RoadInfo("RoadA", 100))
        Roads.Add("RoadB", New RoadInfo("RoadB", 150))
        Roads.Add("IntersectionAB", New RoadInfo("IntersectionAB", 50))

        ' The light shares its key with the IntersectionAB road, which PredictQueueLength relies
        ' on when it counts vehicles whose CurrentRoad equals a light ID.
        TrafficLights.Add("IntersectionAB", New TrafficLight("IntersectionAB", 30, 20)) ' 30 sec green, 20 sec red

        ' All twenty start on RoadA, so each tick raises RoadA's tally by 20: 20, 40, 60, 80 and
        ' then 100, after which every vehicle waits.
        For i As Integer = 1 To 20
            Vehicles.Add(New VehicleInfo($"Vehicle{i}", "RoadA"))
        Next

        Console.WriteLine("Simulation environment initialized.")
    End Sub

    ' Start the simulation loop
    Public Sub StartSimulation()
        ' Due time 0 runs the first update at once, then every 1000 ms. Callbacks run on
        ' thread-pool threads, and each update holds the vehicle list so callers' changes wait.
        SimulationTimer = New System.Threading.Timer(AddressOf UpdateSimulation, Nothing, 0, 1000) ' Update every second
        Console.WriteLine("Simulation started. Updating every second...")
    End Sub

    ' Core simulation logic
    Private Sub UpdateSimulation(state As Object)
        ' The steps run in this order, so DetectCongestion sees the tallies raised earlier in the
        ' same tick.
        SyncLock Vehicles
            ' Update vehicles and roads
            UpdateVehicles()
            UpdateTrafficLights()
            DetectCongestion()
        End SyncLock

        Console.WriteLine("Simulation updated.")
    End Sub

    ' Update vehicle positions and handle movement
    Private Sub UpdateVehicles()
        ' Every tick, each vehicle adds one to its road's tally while that tally is below
        ' capacity. Nothing here lowers it, so counts climb to capacity and stay there, and no
        ' vehicle changes road in this step.
        For Each vehicle In Vehicles
            Dim currentRoad = Roads(vehicle.CurrentRoad)
            If currentRoad.VehicleCount < currentRoad.Capacity Then
                currentRoad.VehicleCount += 1
                Console.WriteLine($"{vehicle.ID} moved to {vehicle.CurrentRoad}.")
            Else
                Console.WriteLine($"{vehicle.ID} is waiting due to congestion on {vehicle.CurrentRoad}.")
            End If
        Next
    End Sub

    ' Update traffic light states
    Private Sub UpdateTrafficLights()
        ' Toggle advances each light by one tick, so with one-second updates the durations read as
        ' seconds. The log line prints the state every tick, whether or not the light switched.
        For Each light In TrafficLights.Values
            light.Toggle()
            Console.WriteLine($"{light.ID} is now {(If(light.IsGreen, "Green", "Red"))}.")
        Next
    End Sub

    ' Detect congestion on roads
    Private Sub DetectCongestion()
        ' The test is strictly greater than: with threshold 50, RoadA at 40 stays quiet and at 60
        ' is reported, which from a fresh start happens on the third tick.
        For Each road In Roads.Values
            If road.VehicleCount > CongestionThreshold Then
                Console.WriteLine($"Congestion detected on {road.ID}.")
            End If
        Next
    End Sub

    ' Add a vehicle to the simulation
    Public Sub AddVehicle(vehicleID As String, startingRoad As String)
        ' Unknown roads are rejected but duplicate vehicle IDs are not, so later Find calls match
        ' only the first vehicle with a given ID.
        If Roads.ContainsKey(startingRoad) Then
            SyncLock Vehicles
                Vehicles.Add(New VehicleInfo(vehicleID, startingRoad))
            End SyncLock
            Console.WriteLine($"{vehicleID} added to {startingRoad}.")
        Else
            Console.WriteLine($"Error: {startingRoad} does not exist.")
        End If
    End Sub

    ' Remove a vehicle from the simulation
    Public Sub RemoveVehicle(vehicleID As String)
        ' Find returns the first match, so with duplicate IDs one call removes one vehicle.
        ' Removing a vehicle does not lower any road's tally.
        Dim vehicle = Vehicles.Find(Function(v) v.ID = vehicleID)
        If vehicle IsNot Nothing Then
            SyncLock Vehicles
                Vehicles.Remove(vehicle)
            End SyncLock
            Console.WriteLine($"{vehicleID} removed from simulation.")
        Else
            Console.WriteLine($"Error: {vehicleID} not found.")
        End If
    End Sub

    ' Reset the simulation
    Public Sub ResetSimulation()
        ' Only vehicles, roads and lights are cleared. Emergency vehicles, accident reports,
        ' weather and the optimization flag are kept, so emergency entries then name road keys
        ' that no longer exist until roads are re-created.
        SyncLock Vehicles
            Vehicles.Clear()
            Roads.Clear()
            TrafficLights.Clear()
        End SyncLock
        Console.WriteLine("Simulation reset.")
    End Sub

    ' Get total vehicles in the simulation
    Public Function GetTotalVehicles() As Integer
        Return Vehicles.Count
    End Function

    ' Get average vehicle count per road
    Public Function GetAverageVehiclesPerRoad() As Double
        ' Guards the division when no roads exist, e.g. after ResetSimulation. Otherwise the sum
        ' over the count gives a Double, so tallies 100, 0 and 0 give 33.33.
        If Roads.Count = 0 Then Return 0
        Return Roads.Values.Sum(Function(r) r.VehicleCount) / Roads.Count
    End Function

    ' Check if a road is congested
    Public Function IsRoadCongested(roadID As String) As Boolean
        If Roads.ContainsKey(roadID) Then
            Return Roads(roadID).VehicleCount > CongestionThreshold
        End If
        Return False ' Road not found, assume no congestion
    End Function

    ' Get the status of a specific traffic light
    Public Function GetTrafficLightStatus(lightID As String) As String
        If TrafficLights.ContainsKey(lightID) Then
            Return If(TrafficLights(lightID).IsGreen, "Green", "Red")
        End If
        Return "Unknown"
    End Function

    ' Check if the system is under heavy traffic
    Public Function IsSystemUnderHeavyTraffic() As Boolean
        Dim totalVehicles = GetTotalVehicles()
        ' Compares vehicles with half the road count, so with three roads any two or more vehicles
        ' count as heavy traffic.
        Return totalVehicles > Roads.Count * 0.5
    End Function

    ' Estimate time to travel to a destination
    Public Function EstimateTravelTime(vehicleID As String) As Integer
        Dim vehicle = Vehicles.Find(Function(v) v.ID = vehicleID)
        ' The road's whole tally is taken as vehicles ahead, so a vehicle on RoadA at 100 gets
        ' 200. -1 also comes back when the vehicle's road key is gone.
        If vehicle IsNot Nothing AndAlso Roads.ContainsKey(vehicle.CurrentRoad) Then
            Dim road = Roads(vehicle.CurrentRoad)
            Return road.VehicleCount * 2 ' 2 minutes per vehicle ahead
        End If
        Return -1 ' Vehicle not found
    End Function

    ' Find the least congested route
    Public Function FindLeastCongestedRoad() As String
        ' OrderBy is stable, so among equal tallies the road enumerated first wins. An empty
        ' dictionary yields "None".
        Dim leastCongested = Roads.Values.OrderBy(Function(r) r.VehicleCount).FirstOrDefault()
        Return If(leastCongested IsNot Nothing, leastCongested.ID, "None")
    End Function

    ' Get a summary report of the simulation
    Public Function GetSimulationReport() As String
        Dim report As New StringBuilder()
        report.AppendLine("=== Simulation Report ===")
        report.AppendLine($"Total Vehicles: {GetTotalVehicles()}")
        report.AppendLine($"Average Vehicle Count: {GetAverageVehiclesPerRoad():F2}")

        report.AppendLine("Road Congestion Status:")
        ' Lists tallies, not the vehicles on each road; the two can differ because removal and
        ' rerouting leave tallies unchanged.
        For Each road In Roads.Values
            report.AppendLine($"  {road.ID}: {road.VehicleCount} vehicles")
        Next

        report.AppendLine("Traffic Light Status:")
        For Each light In TrafficLights.Values
            report.AppendLine($"  {light.ID}: {If(light.IsGreen, "Green", "Red")}")
        Next

        Return report.ToString()
    End Function

    ' Add variable weather conditions affecting traffic
    Public Sub SimulateWeather()
        ' A new Random is made per call, and the draw can repeat the current condition, including
        ' "Clear".
        Dim rnd As New Random()
        Dim conditions = {"Rain", "Snow", "Fog", "Clear"}
        ' Capacities are scaled only on a change between clear and adverse, so Rain to Snow leaves
        ' them alone and the cut is never applied twice.
        Dim wasClear = WeatherConditions = "Clear"
        WeatherConditions = conditions(rnd.Next(conditions.Length))
        Console.WriteLine($"Weather changed to {WeatherConditions}. Adjusting traffic parameters.")

        ' Adjust road capacities when the weather turns adverse or clears
        If WeatherConditions <> "Clear" AndAlso wasClear Then
            For Each road In Roads.Values
                ' Capacity is Integer, so the product is rounded to even: 100 becomes 75, 150
                ' becomes 112 and 50 becomes 38.
                road.Capacity *= 0.75 ' Reduce capacity by 25% in adverse weather
            Next
        ElseIf WeatherConditions = "Clear" AndAlso Not wasClear Then
            For Each road In Roads.Values
                ' Continuing that example, 75 returns to 100, 112 to 149 and 38 to 51.
                road.Capacity /= 0.75 ' Restore capacity, to within one as the cut was rounded
            Next
        End If
    End Sub

    ' Register an emergency vehicle on a road
    Public Sub AddEmergencyVehicle(vehicleID As String, startingRoad As String)
        If Roads.ContainsKey(startingRoad) Then
            ' Indexer assignment replaces an existing entry with the same ID. These vehicles are
            ' kept apart from the main list, so the tick never moves them and GetTotalVehicles and
            ' NotifyDrivers skip them.
            EmergencyVehicles(vehicleID) = New VehicleInfo(vehicleID, startingRoad)
            Console.WriteLine($"Emergency vehicle {vehicleID} added to {startingRoad}.")
        Else
            Console.WriteLine($"Error: {startingRoad} does not exist.")
        End If
    End Sub

    ' Emergency vehicle priority system
    Public Sub PrioritizeEmergencyVehicles()
        For Each vehicle In EmergencyVehicles.Values
            ' Each call takes one off the tally of every road holding an emergency vehicle, never
            ' below zero; two emergency vehicles on one road lower it by two.
            Dim road = Roads(vehicle.CurrentRoad)
            If road.VehicleCount > 0 Then
                road.VehicleCount -= 1 ' Allow emergency vehicle to bypass congestion
                Console.WriteLine($"{vehicle.ID} prioritized on {road.ID}.")
            End If
        Next
    End Sub

    ' Real-time accident report system
    Public Sub ReportAccident(vehicleID As String, roadID As String, severity As Integer)
        ' ResolveAccidentReport and CalculateAccidentRisk read VehicleID, RoadID and Severity back
        ' by name, so these property names must stay as they are.
        Dim accident = New With {.VehicleID = vehicleID, .RoadID = roadID, .Severity = severity}
        AccidentReports.Add(accident)
        Console.WriteLine($"Accident logged: Vehicle {vehicleID} on {roadID} with severity {severity}.")
    End Sub

    Public Sub ResolveAccidentReport()
        ' Walking backwards lets RemoveAt drop an item without shifting the ones still to be
        ' visited. Severity 2 or below is resolved; 3 and up stays listed.
        For i As Integer = AccidentReports.Count - 1 To 0 Step -1
            Dim accident = AccidentReports(i)
            If accident.Severity <= 2 Then
                AccidentReports.RemoveAt(i)
                Console.WriteLine($"Resolved accident involving {accident.VehicleID} on {accident.RoadID}.")
            Else
                Console.WriteLine($"Ongoing accident involving {accident.VehicleID} on {accident.RoadID}.")
            End If
        Next
    End Sub

    ' AI-based traffic optimization
    Public Sub EnableAIOptimization()
        OptimizationEnabled = True
        Console.WriteLine("AI-based traffic optimization enabled.")

        ' Simulate AI adjustments (example: dynamically changing traffic light timings)
        For Each light In TrafficLights.Values
            ' The Integer durations round, so 30 green becomes 36 and 20 red becomes 16. Repeated
            ' enable calls compound the change.
            light.GreenDuration *= 1.2
            light.RedDuration *= 0.8
        Next
    End Sub

    Public Sub DisableAIOptimization()
        OptimizationEnabled = False
        Console.WriteLine("AI-based traffic optimization disabled.")

        ' Reset traffic light timings to original state
        For Each light In TrafficLights.Values
            ' From 36 and 16 this gives back exactly 30 and 20, but other values can end one off
            ' after rounding. A call without a prior enable scales the timings the other way.
            light.GreenDuration /= 1.2
            light.RedDuration /= 0.8
        Next
    End Sub

    ' Road closure feature
    Public Sub CloseRoad(roadID As String, durationInSeconds As Integer)
        If Roads.ContainsKey(roadID) Then
            ' A second closure while one is pending saves 0 as its original capacity, so whichever
            ' continuation runs last decides the final capacity.
            Dim originalCapacity = Roads(roadID).Capacity
            ' Zero capacity makes UpdateVehicles hold every vehicle on this road. Reports that
            ' divide by capacity show infinity or NaN until the road reopens.
            Roads(roadID).Capacity = 0
            Console.WriteLine($"{roadID} closed for {durationInSeconds} seconds.")

            ' The continuation runs on a thread-pool thread after the delay and reopens the road
            ' at the capacity it held before, so RoadB comes back at 150. The multiplication is
            ' checked, so more than 2147483 seconds throws OverflowException. Task.Delay rejects
            ' negatives other than -1.
            Task.Delay(durationInSeconds * 1000).ContinueWith(Sub(t) Roads(roadID).Capacity = originalCapacity)
        Else
            Console.WriteLine($"Error: Road {roadID} does not exist.")
        End If
    End Sub

    ' Real-time notifications for drivers
    Public Sub NotifyDrivers(message As String)
        ' Only main-list vehicles get alerts; emergency vehicles are not included.
        For Each vehicle In Vehicles
            Console.WriteLine($"Alert to {vehicle.ID}: {message}")
        Next
    End Sub

    ' Peak hour detection and adjustments
    Public Sub DetectPeakHours()
        ' Hours come from local time, so peak covers 07:00 to 08:59 and 17:00 to 18:59.
        Dim peakHours = New Integer() {7, 8, 17, 18}
        Dim currentHour = DateTime.Now.Hour
        If peakHours.Contains(currentHour) Then
            Console.WriteLine("Peak hour detected. Increasing vehicle spawn rate.")
            ' The IDs are fixed, so each peak-hour call adds two more vehicles with the same IDs
            ' as before. AddVehicle logs an error instead if RoadA or RoadB is gone.
            AddVehicle("PeakVehicle1", "RoadA")
            AddVehicle("PeakVehicle2", "RoadB")
        Else
            Console.WriteLine("Off-peak hour detected. Reducing vehicle spawn rate.")
        End If
    End Sub

    ' Congestion prediction
    Public Function PredictCongestion(inMinutes As Integer) As Boolean
        ' Growth is linear, not compounded: 20 vehicles over 10 minutes gives 20 × 2 = 40.
        Dim predictedVehicles = Vehicles.Count * (1 + inMinutes * 0.1) ' Assume 10% increase per minute
        ' Compares with 80% of total capacity. With capacities 100, 150 and 50 that is 240, so the
        ' 40 above predicts no congestion.
        Return predictedVehicles > Roads.Values.Sum(Function(r) r.Capacity) * 0.8 ' Congestion threshold
    End Function

    ' Safety indicator for accidents
    Public Function CalculateSafetyIndicator(accident As Object) As Double
        ' Expects an object with RoadID and Severity like those ReportAccident stores. An unknown
        ' road throws KeyNotFoundException.
        Dim road = Roads(accident.RoadID)
        ' Severity is divided by five and multiplied by the tally, so severity 3 on a road with
        ' 100 vehicles gives 60.
        Dim impactFactor As Object = (accident.Severity / 5) * road.VehicleCount
        Console.WriteLine($"Accident impact on {accident.RoadID}: {impactFactor:F2}")
        Return impactFactor
    End Function

    ' Weather prediction integration
    Public Function PredictTravelTimeWithWeather(vehicleID As String) As Integer
        ' The Double product is rounded to Integer on return. A base of 200 in Rain gives 300, and
        ' a -1 from EstimateTravelTime becomes -2 in Snow.
        Dim baseTime = EstimateTravelTime(vehicleID)
        Select Case WeatherConditions
            Case "Rain"
                Return baseTime * 1.5
            Case "Snow"
                Return baseTime * 2.0
            Case "Fog"
                Return baseTime * 1.2
            Case Else
                Return baseTime
        End Select
    End Function

    ' Find the most congested intersection
    Public Function FindMostCongestedRoad() As String
        ' Contains is case-sensitive, so only keys with "Intersection" in that casing are
        ' considered.
        Dim intersections = Roads.Where(Function(kvp) kvp.Key.Contains("Intersection")).ToList()
        Dim mostCongested = intersections.OrderByDescending(Function(kvp) kvp.Value.VehicleCount).FirstOrDefault()
        ' FirstOrDefault on an empty list gives a default pair whose Value is Nothing, which maps
        ' to "None".
        Return If(mostCongested.Value IsNot Nothing, mostCongested.Key, "None")
    End Function

    ' Heatmap visualization for traffic density
    Public Function GenerateTrafficDensityHeatmap() As String
        Dim heatmap As New StringBuilder()
        heatmap.AppendLine("=== Traffic Heatmap ===")
        For Each road In Roads.Values
            ' Dividing with / gives a Double, so 60 of 100 reads 60.00%. A road at capacity 0
            ' shows NaN or infinity.
            Dim density = (road.VehicleCount / road.Capacity) * 100
            heatmap.AppendLine($"{road.ID}: {density:F2}% density")
        Next
        Return heatmap.ToString()
    End Function

    ' Load balancing for emergency conditions
    Public Function CheckEmergencyCongestion() As Boolean
        ' Returns as soon as one emergency vehicle's road is at or over capacity; the main list is
        ' not checked.
        For Each vehicle In EmergencyVehicles.Values
            Dim road = Roads(vehicle.CurrentRoad)
            If road.VehicleCount >= road.Capacity Then
                Return True
            End If
        Next
        Return False
    End Function

    ' Smart traffic assistant for individual vehicles
    Public Function SuggestAlternateRoute(vehicleID As String) As String
        ' vehicleID must exist: when Find returns Nothing, the lambda reads CurrentRoad from
        ' Nothing and throws NullReferenceException.
        Dim vehicle = Vehicles.Find(Function(v) v.ID = vehicleID)
        ' Picks the first other road with spare room in enumeration order, not the emptiest one.
        Dim alternateRoad = Roads.Values.Where(Function(r) r.ID <> vehicle.CurrentRoad AndAlso r.VehicleCount < r.Capacity).FirstOrDefault()
        Return If(alternateRoad IsNot Nothing, alternateRoad.ID, "No alternate route available")
    End Function

    ' Integration with virtual toll booths
    Public Function SimulateTollBoothCongestion() As Double
        ' The sums are Integer and / yields a Double, so one light at 30 green and 20 red gives
        ' 60. With no lights, 0/0 gives NaN.
        Dim totalCycleDuration = TrafficLights.Values.Sum(Function(l) l.GreenDuration + l.RedDuration)
        Dim tollBoothLoad = TrafficLights.Values.Sum(Function(l) l.GreenDuration)
        Return (tollBoothLoad / totalCycleDuration) * 100
    End Function

    ' Autonomous rerouting during congestion
    Public Function RerouteVehiclesDuringCongestion() As String
        Dim reroutedCount As Integer = 0

        ' Only CurrentRoad changes and tallies stay as they were. A congested road therefore keeps
        ' its count, and vehicles leaving the same road all go to the same first road with room.
        For Each vehicle In Vehicles
            Dim currentRoad = Roads(vehicle.CurrentRoad)
            If currentRoad.VehicleCount > CongestionThreshold Then
                Dim alternateRoad = Roads.Values.Where(Function(r) r.ID <> vehicle.CurrentRoad AndAlso r.VehicleCount < r.Capacity).FirstOrDefault()
                If alternateRoad IsNot Nothing Then
                    vehicle.CurrentRoad = alternateRoad.ID
                    reroutedCount += 1
                    Console.WriteLine($"{vehicle.ID} rerouted from {currentRoad.ID} to {alternateRoad.ID}.")
                End If
            End If
        Next

        Return $"Rerouted {reroutedCount} vehicles due to congestion."
    End Function

    ' Predict traffic light queue lengths
    Public Function PredictQueueLength(lightID As String) As Integer
        ' Light IDs double as road keys, so vehicles whose CurrentRoad equals the light ID count
        ' as waiting at it.
        Dim vehiclesWaiting = Vehicles.Where(Function(v) v.CurrentRoad = lightID).Count()
        If TrafficLights.ContainsKey(lightID) Then
            Dim light = TrafficLights(lightID)
            ' The red share of the cycle scales the count: 5 vehicles at a 30/20 light give 5 ×
            ' 0.4 = 2. The logged value is unrounded, while the Integer return rounds to even.
            Dim queueLength = vehiclesWaiting * (light.RedDuration / (light.GreenDuration + light.RedDuration))
            Console.WriteLine($"Predicted queue length at {lightID}: {queueLength}")
            Return queueLength
        Else
            Console.WriteLine($"Error: Traffic light {lightID} not found.")
            Return -1
        End If
    End Function

    ' Environmental impact monitoring (CO2 output)
    Public Function CalculateCarbonEmissions() As Double
        Dim totalEmissions As Double = 0
        For Each road In Roads.Values
            Dim emissionFactor As Double = 0.2 ' Example emission factor per vehicle
            ' Uses road tallies, not the vehicle list, at 0.2 kg each, so tallies 100, 0 and 0
            ' give 20.00.
            totalEmissions += road.VehicleCount * emissionFactor
        Next
        Console.WriteLine($"Total CO2 emissions: {totalEmissions:F2} kg")
        Return totalEmissions
    End Function

    ' Traffic anomaly detection
    Public Function DetectTrafficAnomalies() As List(Of String)
        Dim anomalies As New List(Of String)
        Dim average = GetAverageVehiclesPerRoad()
        For Each road In Roads.Values
            ' A road must exceed twice the mean. With 100, 0 and 0 the mean is 33.33, so RoadA
            ' passes 66.67 and is listed; a lone road is never listed.
            If road.VehicleCount > average * 2 Then
                anomalies.Add($"Anomaly detected on {road.ID}: Vehicle count {road.VehicleCount} exceeds average.")
            End If
        Next
        Return anomalies
    End Function

    ' Dynamic route optimization for regional planning
    Public Function OptimizeRouteForRegion(startRoad As String, endRoad As String) As String
        ' The graph is complete: every road links to every other, at cost 1 when the source road's
        ' tally is below the neighbour's capacity and 10 otherwise.
        Dim graph As New Dictionary(Of String, Dictionary(Of String, Integer))
        For Each road In Roads.Keys
            graph(road) = New Dictionary(Of String, Integer)
            For Each neighbor In Roads.Keys
                If road <> neighbor Then
                    graph(road)(neighbor) = If(Roads(road).VehicleCount < Roads(neighbor).Capacity, 1, 10)
                End If
            Next
        Next

        ' Dijkstra's algorithm for shortest path
        Dim distances = Roads.Keys.ToDictionary(Function(r) r, Function(r) Integer.MaxValue)
        ' startRoad and endRoad must be road keys. An unknown endRoad throws at the final lookup,
        ' and an unknown startRoad adds a stray entry whose graph lookup throws.
        distances(startRoad) = 0

        Dim visited As New HashSet(Of String)
        While visited.Count < Roads.Count
            ' Finds the unvisited road with the smallest distance by scanning every entry, so the
            ' search is quadratic. Because the graph is complete, the first pass sets every
            ' neighbour's distance, so Integer.MaxValue is never added to.
            Dim nextRoad = distances.Where(Function(kvp) Not visited.Contains(kvp.Key)).OrderBy(Function(kvp) kvp.Value).First().Key
            visited.Add(nextRoad)
            For Each neighbor In graph(nextRoad).Keys
                Dim altDistance = distances(nextRoad) + graph(nextRoad)(neighbor)
                If altDistance < distances(neighbor) Then
                    distances(neighbor) = altDistance
                End If
            Next
        End While

        ' Only the distance is returned, not the path. With RoadA at 100 and capacities 100, 150
        ' and 50, RoadA to IntersectionAB costs 10 directly but 1 + 1 = 2 through RoadB, so the
        ' result is 2.
        Return $"Optimized route from {startRoad} to {endRoad}: Distance {distances(endRoad)}"
    End Function

    ' Dashboard for real-time traffic analytics
    Public Function GenerateTrafficDashboard() As String
        Dim dashboard As New StringBuilder()
        dashboard.AppendLine("=== Real-Time Traffic Dashboard ===")
        dashboard.AppendLine($"Current Weather: {WeatherConditions}")
        dashboard.AppendLine($"Total Vehicles: {Vehicles.Count}")
        dashboard.AppendLine($"Most Congested Road: {FindMostCongestedRoad()}")
        ' CalculateCarbonEmissions also writes its own console line while the dashboard is built.
        dashboard.AppendLine($"Environmental Impact: {CalculateCarbonEmissions():F2} kg CO2")

        dashboard.AppendLine("Traffic Light Status:")
        For Each light In TrafficLights.Values
            dashboard.AppendLine($"  {light.ID}: {If(light.IsGreen, "Green", "Red")}")
        Next

        Return dashboard.ToString()
    End Function

    ' Flow efficiency per road
    Public Function CalculateRoadFlowEfficiency() As Dictionary(Of String, Double)
        Dim efficiency As New Dictionary(Of String, Double)
        Dim vehiclesIn, vehiclesOut
        For Each road In Roads.Values
            vehiclesIn = road.VehicleCount
            vehiclesOut = road.Capacity - road.VehicleCount
            ' vehiclesIn plus vehiclesOut equals capacity, so this is the tally over capacity plus
            ' one. The plus one keeps the denominator nonzero at capacity 0, and RoadA at 100 of
            ' 100 gives 99.01.
            efficiency(road.ID) = (vehiclesIn / (vehiclesIn + vehiclesOut + 1)) * 100
        Next
        Return efficiency
    End Function

    ' Simulate the effect of expanding a road's capacity
    Public Function SimulateRoadExpansion(roadID As String, additionalCapacity As Integer) As String
        If Roads.ContainsKey(roadID) Then
            Dim originalCapacity = Roads(roadID).Capacity
            ' IsRoadCongested compares the tally with CongestionThreshold. The capacity is put
            ' back afterwards, so the road is left as found.
            Dim congestedBefore = IsRoadCongested(roadID)
            Roads(roadID).Capacity += additionalCapacity
            Dim congestedAfter = IsRoadCongested(roadID)
            Roads(roadID).Capacity = originalCapacity
            Return $"Simulated expansion of {roadID}: Congestion before={congestedBefore}, after={congestedAfter}"
        Else
            Return $"Error: Road {roadID} does not exist."
        End If
    End Function

    ' Seasonal traffic prediction
    Public Function PredictSeasonalTraffic(season As String) As Integer
        Dim baseCount = Vehicles.Count
        ' ToLower makes matching case-insensitive, and a Nothing season throws
        ' NullReferenceException. Products are rounded to Integer, so 20 vehicles give 26 in
        ' winter, 18 in summer and 22 in spring or fall.
        Select Case season.ToLower()
            Case "winter"
                Return baseCount * 1.3
            Case "summer"
                Return baseCount * 0.9
            Case "spring", "fall"
                Return baseCount * 1.1
            Case Else
                Return baseCount
        End Select
    End Function

    ' Impact of public transport on private vehicle count
    Public Function SimulatePublicTransportImpact(busCount As Integer) As Double
        Dim totalVehicles = Vehicles.Count
        ' Removal is capped at 20% of the fleet, rounded, so with 20 vehicles at most 4 come off
        ' and 10 buses give 20.00%. With no vehicles, 0/0 gives NaN.
        Dim reducedVehicles = Math.Min(busCount, CInt(totalVehicles * 0.2))
        Dim remainingVehicles = totalVehicles - reducedVehicles
        Dim reductionPercentage As Double = (totalVehicles - remainingVehicles) / totalVehicles * 100
        Console.WriteLine($"Public transport reduced private vehicles by {reductionPercentage:F2}%")
        Return reductionPercentage
    End Function

    ' Accident risk estimation for a road
    Public Function CalculateAccidentRisk(roadID As String) As Double
        If Not Roads.ContainsKey(roadID) Then
            Console.WriteLine($"Error: Road {roadID} not found.")
            Return -1
        Else
            Dim road = Roads(roadID)
            Dim risk As Double = 0
            ' Risk is a weighted sum: load ratio × 0.6, plus 0.3 in rain, plus 0.2 if any logged
            ' accident is on this road. A full RoadA in rain with an accident scores 1.1.
            risk += road.VehicleCount / road.Capacity * 0.6
            risk += If(WeatherConditions = "Rain", 0.3, 0)
            risk += If(AccidentReports.Any(Function(a) a.RoadID = roadID), 0.2, 0)
            Console.WriteLine($"Accident risk on {roadID}: {risk:F2}")
            Return risk
        End If
    End Function

    ' Convert a binary string to text
    Friend Shared Function BinaryToText(binary As String) As String
        Dim result As New StringBuilder()
        ' The length check lets every 8-character slice be read. An empty string passes and
        ' returns an empty result.
        If binary.Length Mod 8 <> 0 Then Throw New ArgumentException("Binary string length must be a multiple of 8.")
        For i As Integer = 0 To binary.Length - 1 Step 8
            Dim byteString = binary.Substring(i, 8)
            ' Each slice is parsed as base 2, so any character other than 0 or 1 throws
            ' FormatException; "01000001" gives 65.
            Dim code = Convert.ToInt32(byteString, 2)
            Dim character = Chr(code)
            result.Append(character)
        Next
        Return result.ToString()
    End Function

    ' Adjust traffic light timings based on congestion
    Public Function OptimizeTrafficLightTimings() As Boolean
        Dim optimized As Boolean = False
        ' The mean tally drives the change: at 33.33 green grows by 17 and red shrinks by 7, so
        ' 30/20 becomes 47/13, with floors of 10 and 5. Calls accumulate, and a zero mean leaves
        ' lights unchanged.
        Dim congestionLevel = GetAverageVehiclesPerRoad()
        For Each light In TrafficLights.Values
            If congestionLevel > 0 Then
                light.GreenDuration = Math.Max(10, light.GreenDuration + CInt(congestionLevel * 0.5))
                light.RedDuration = Math.Max(5, light.RedDuration - CInt(congestionLevel * 0.2))
                optimized = True
            End If
        Next
        Console.WriteLine($"Traffic light timings optimized: {If(optimized, "Success", "No changes")}")
        ' False comes back when the mean is zero or no lights exist.
        Return optimized
    End Function

    ' Heatmap of driver satisfaction based on traffic conditions
    Public Function GenerateDriverSatisfactionHeatmap() As String
        Dim heatmap As New StringBuilder()
        heatmap.AppendLine("=== Driver Satisfaction Heatmap ===")
        For Each road In Roads.Values
            ' Satisfaction is 100 minus the load percentage, floored at 0. A road at 60 of 100
            ' gives 40.00%, and an overfull road, such as one whose capacity fell after filling,
            ' shows 0.
            Dim satisfaction = 100 - (road.VehicleCount / road.Capacity * 100)
            satisfaction = Math.Max(0, satisfaction)
            heatmap.AppendLine($"{road.ID}: Satisfaction {satisfaction:F2}%")
        Next
        Return heatmap.ToString()
    End Function

    ' Simulation of traffic congestion after implementing a toll
    Public Function SimulateTollImpactOnCongestion(tollRate As Double) As Dictionary(Of String, Integer)
        Dim reducedCongestion As New Dictionary(Of String, Integer)
        For Each road In Roads.Values
            Dim initialVehicles = road.VehicleCount
            ' Assigning the Double to an Integer rounds to even: 33 vehicles at 10% leave 29.7,
            ' rounded to 30, so 3 are counted as removed. Tallies are not changed.
            Dim reducedVehicles As Integer = initialVehicles * (1 - tollRate / 100)
            reducedCongestion(road.ID) = initialVehicles - reducedVehicles
            Console.WriteLine($"Toll impact on {road.ID}: Reduced {reducedCongestion(road.ID)} vehicles")
        Next
        Return reducedCongestion
    End Function

    ' Predictive maintenance of roads
    Public Function PredictRoadMaintenanceNeeds() As List(Of String)
        Dim maintenanceNeeds As New List(Of String)
        For Each road In Roads.Values
            Dim wearRate = road.VehicleCount / road.Capacity
            ' Tallies rise only while below capacity, so a ratio above 1.5 needs capacity to drop
            ' well under an existing tally. A closed road still holding vehicles has an infinite
            ' ratio and is listed.
            If wearRate > 1.5 Then
                maintenanceNeeds.Add($"{road.ID} (Congestion Ratio: {wearRate:F2})")
            End If
        Next
        Return maintenanceNeeds
    End Function

    ' Impact of autonomous vehicles on traffic efficiency
    Public Function SimulateAutonomousVehiclesImpact(autonomousPercentage As Double) As Double
        Dim totalVehicles As Integer = Vehicles.Count
        ' The product is rounded to Integer, so 20 vehicles at 50% give 10 autonomous and 10
        ' others.
        Dim autonomousVehicles As Integer = totalVehicles * autonomousPercentage / 100
        Dim nonAutonomousVehicles = totalVehicles - autonomousVehicles

        ' Assume autonomous vehicles reduce congestion by 20%
        Dim reducedCongestion = (autonomousVehicles * 0.8) + (nonAutonomousVehicles * 0.2)
        ' The weights 0.8 and 0.2 make the result run from 20% with no autonomous vehicles to 80%
        ' with all. The 10/10 example gives 8 + 2 = 10, or 50%, and an empty fleet gives NaN.
        Dim efficiencyImprovement = reducedCongestion / totalVehicles * 100

        Console.WriteLine($"Autonomous vehicles improved traffic efficiency by {efficiencyImprovement:F2}%")
        Return efficiencyImprovement
    End Function

    ''' <summary>
    ''' CurrentRoad holds a key into Roads; the tick and most queries look it up with the indexer,
    ''' so it must name an existing road.
    ''' </summary>
    Public Class VehicleInfo
        Property ID As String
        Property CurrentRoad As String

        Sub New(vehicleId As String, startingRoad As String)
            ID = vehicleId
            CurrentRoad = startingRoad
        End Sub
    End Class

    ''' <summary>
    ''' VehicleCount is a running tally kept apart from the vehicle list: adding, removing or
    ''' rerouting a VehicleInfo does not change it.
    ''' </summary>
    Public Class RoadInfo
        Property ID As String
        Property Capacity As Integer
        Property VehicleCount As Integer

        Sub New(roadId As String, roadCapacity As Integer)
            ID = roadId
            Capacity = roadCapacity
            VehicleCount = 0
        End Sub
    End Class

    ''' <summary>
    ''' Durations count Toggle calls, one per simulation tick, and elapsedTime counts the calls
    ''' since the last switch.
    ''' </summary>
    Public Class TrafficLight
        Property ID As String
        Property GreenDuration As Integer
        Property RedDuration As Integer
        Property IsGreen As Boolean

        Private elapsedTime As Integer

        Sub New(lightId As String, greenTime As Integer, redTime As Integer)
            ID = lightId
            Me.GreenDuration = greenTime
            Me.RedDuration = redTime
            IsGreen = True
            elapsedTime = 0
        End Sub

        ''' <summary>
        ''' A new light starts green. With 30 and 20 it turns red on the 30th call and green again
        ''' 20 calls later, a 50-tick cycle; a duration of 0 or 1 switches on the next call.
        ''' </summary>
        Public Sub Toggle()
            elapsedTime += 1
            If IsGreen AndAlso elapsedTime >= GreenDuration Then
                IsGreen = False
                elapsedTime = 0
            ElseIf Not IsGreen AndAlso elapsedTime >= RedDuration Then
                IsGreen = True
                elapsedTime = 0
            End If
        End Sub
    End Class

End Class
