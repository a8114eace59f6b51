''' <summary>
''' Tracks how often a user completes named tasks and turns those counts into points, levels,
''' rewards, badges and text reports. The constructor builds empty collections and then runs
''' InitializeGame, which fills the task list and the reward table from tasks.txt and rewards.txt or
''' from built-in defaults. CompleteTask only counts names already in the task list. LoadGame and
''' ImportUserDataFromJson replace the counts wholesale. Most other methods read the shared
''' completion counts, often through CalculatePoints at ten points per completion, and several draw
''' from a new Random on each call.
''' </summary>
Public Class HabitTracker
    ''' <summary>
    ''' Maps a task name to its number of completions. An entry appears on the first completion, so
    ''' a listed task that was never completed is absent rather than zero.
    ''' </summary>
    Private UserProgress As Dictionary(Of String, Integer)
    ''' <summary>
    ''' Known task names. CompleteTask ignores any name not listed here, and the planning and
    ''' suggestion methods draw from this list.
    ''' </summary>
    Private TaskList As List(Of String)
    ''' <summary>
    ''' Maps a point threshold to a reward name. The milestone and forecast lookups search it for
    ''' the smallest key above a point total.
    ''' </summary>
    Private RewardSystem As Dictionary(Of Integer, String)
    ''' <summary>
    ''' InitializeGame sets this to True, and the constructor always calls InitializeGame, so any
    ''' fully constructed instance reports True.
    ''' </summary>
    Private GameState As Boolean

    'Initializes the game
    Public Sub New()
        ' The collections must exist before InitializeGame runs, because it clears and fills them.
        UserProgress = New Dictionary(Of String, Integer)()
        TaskList = New List(Of String)()
        RewardSystem = New Dictionary(Of Integer, String)()
        GameState = False
        InitializeGame()
    End Sub

    'Prepares tasks and rewards
    Public Sub InitializeGame()
        ' Completion counts are left untouched here; only tasks and rewards are reloaded. The file
        ' names are relative, so they are looked up in the process's current directory.
        GameState = True
        ' Tasks and rewards start empty, so calling this again loads them afresh.
        TaskList.Clear()
        RewardSystem.Clear()
        LoadTasks("tasks.txt")
        LoadRewards("rewards.txt")
        Console.WriteLine("Game initialized successfully!")
    End Sub

    'Adds tasks
    Public Sub AddTask(taskName As String)
        ' List.Contains uses exact, case-sensitive string equality, so "exercise" and "Exercise"
        ' count as separate tasks.
        If Not TaskList.Contains(taskName) Then
            TaskList.Add(taskName)
            Console.WriteLine($"Task added: {taskName}")
        Else
            Console.WriteLine("Task already exists.")
        End If
    End Sub

    'Marks tasks complete
    Public Sub CompleteTask(taskName As String)
        ' A name not in TaskList is rejected without changing progress. Counts added through
        ' CompleteTask therefore always belong to listed tasks.
        If TaskList.Contains(taskName) Then
            If UserProgress.ContainsKey(taskName) Then
                UserProgress(taskName) += 1
            Else
                UserProgress(taskName) = 1
            End If
            Console.WriteLine($"Task completed: {taskName}")
        Else
            Console.WriteLine("Invalid task name.")
        End If
    End Sub

    'Shows user progress
    Public Sub ViewProgress()
        Console.WriteLine("User Progress:")
        ' Only tasks completed at least once are printed, since untouched tasks have no entry.
        For Each entry In UserProgress
            Console.WriteLine($"{entry.Key}: Completed {entry.Value} times")
        Next
    End Sub

    'Displays reward system
    Public Sub DisplayRewards()
        Console.WriteLine("Available Rewards:")
        ' Rewards are printed in the dictionary's enumeration order, not sorted by points.
        For Each reward In RewardSystem
            Console.WriteLine($"Points Required: {reward.Key}, Reward: {reward.Value}")
        Next
    End Sub

    'Clears the progress
    Public Sub ResetGame()
        ' Tasks and rewards are kept. Clearing the counts drops every score derived from them back
        ' to zero.
        UserProgress.Clear()
        Console.WriteLine("User progress has been reset.")
    End Sub

    'Saves the progress
    Public Sub SaveGame(filePath As String)
        ' A StreamWriter opened with only a path overwrites any existing file. Each line is
        ' name:count, the format LoadGame reads back.
        Using writer As New IO.StreamWriter(filePath)
            For Each entry In UserProgress
                writer.WriteLine($"{entry.Key}:{entry.Value}")
            Next
        End Using
        Console.WriteLine("Progress saved to file.")
    End Sub

    'Loads the progress
    Public Sub LoadGame(filePath As String)
        If IO.File.Exists(filePath) Then
            ' Progress is cleared only when the file exists, so a missing file leaves the current
            ' counts as they were.
            UserProgress.Clear()
            Dim lines = IO.File.ReadAllLines(filePath)
            For Each line In lines
                Dim parts = line.Split(":"c)
                ' The count follows the last colon, so a task name may contain ':'.
                If parts.Length >= 2 Then
                    ' Example: "Read: a book:3" splits into three parts; the first two are joined
                    ' back into "Read: a book" and the count is 3. Lines with no colon are
                    ' skipped. A count that is not an integer makes Integer.Parse throw out of
                    ' this method, after earlier lines were already stored.
                    UserProgress(String.Join(":", parts.Take(parts.Length - 1))) = Integer.Parse(parts.Last())
                End If
            Next
            Console.WriteLine("Progress loaded from file.")
        Else
            Console.WriteLine("File not found.")
        End If
    End Sub

    'Checks achievements
    Public Sub CheckAchievements()
        Dim achievements As New List(Of String)

        ' Define achievements based on task progress
        For Each entry In UserProgress
            ' Each task earns at most one achievement: 10 or more completions give Master, 5 to 9
            ' give Pro, and fewer give none.
            If entry.Value >= 10 Then
                achievements.Add($"Master of {entry.Key} (Completed 10+ times)")
            ElseIf entry.Value >= 5 Then
                achievements.Add($"Pro at {entry.Key} (Completed 5+ times)")
            End If
        Next

        If achievements.Count > 0 Then
            Console.WriteLine("Achievements Unlocked:")
            For Each achievement In achievements
                Console.WriteLine(achievement)
            Next
        Else
            Console.WriteLine("No achievements unlocked yet.")
        End If
    End Sub

    'Figures points
    Public Function CalculatePoints() As Integer
        Dim points As Integer = 0
        For Each entry In UserProgress
            ' Example: counts {Exercise: 3, Meditate: 2} are 5 completions and 50 points.
            points += entry.Value * 10 ' 10 points per task completion
        Next
        Return points
    End Function

    'Determines eligibility
    Public Function CheckRewardEligibility(pointsRequired As Integer) As Boolean
        ' A threshold equal to the total counts as eligible, so 100 points qualifies for a
        ' 100-point reward.
        Return CalculatePoints() >= pointsRequired
    End Function

    'Gets random rewards
    Public Function GetRandomReward() As String
        Dim rnd As New Random()
        Dim rewards As List(Of String) = RewardSystem.Values.ToList()
        ' Random.Next(n) returns 0 to n-1. With an empty reward table, Next(0) returns 0 and
        ' indexing the empty list throws, so at least one reward must be loaded.
        Return rewards(rnd.Next(rewards.Count))
    End Function

    'Gets top task highlights
    Public Function GetTopTaskHighlight() As String
        If UserProgress.Count = 0 Then Return "No tasks completed yet."

        ' OrderByDescending is a stable sort, so on a tie the task that comes first in dictionary
        ' enumeration wins.
        Dim topTask = UserProgress.OrderByDescending(Function(x) x.Value).First()
        Return $"Top Task: {topTask.Key} (Completed {topTask.Value} times)"
    End Function

    'Validates username
    Public Function ValidateUsername(username As String) As Boolean
        Dim pattern As String = "^[a-zA-Z0-9]{3,20}$"
        ' Accepts 3 to 20 ASCII letters or digits and nothing else. Spaces, underscores and
        ' accented letters fail.
        Return System.Text.RegularExpressions.Regex.IsMatch(username, pattern)
    End Function

    'Generates rewards
    Public Function GenerateDailyChallengeReward() As Integer
        Dim rnd As New Random()
        ' The upper bound of Random.Next is exclusive, so the result runs from 0 up to and
        ' including the number of tracked tasks.
        Return rnd.Next(0, UserProgress.Count + 1)
    End Function

    'Checks game state
    Public Function IsGameLoaded() As Boolean
        Return GameState
    End Function

    'Finds next milestone
    Public Function GetNextMilestone() As String
        Dim userPoints = CalculatePoints()
        ' FirstOrDefault yields 0 when no threshold exceeds the points, and the next line reads
        ' that as no milestone left. Example with the default rewards and 120 points: 250 is the
        ' smallest key above 120, giving "250 points for Silver Trophy".
        Dim nextMilestone = RewardSystem.Keys.Where(Function(points) points > userPoints).OrderBy(Function(points) points).FirstOrDefault()

        If nextMilestone = 0 Then Return "No more milestones available."
        Return $"Next Milestone: {nextMilestone} points for {RewardSystem(nextMilestone)}"
    End Function

    'Loads tasks from file
    Private Sub LoadTasks(filePath As String)
        If IO.File.Exists(filePath) Then
            ' Lines are added as they stand, so duplicates and blank lines from the file are kept,
            ' unlike AddTask, which refuses duplicates.
            TaskList.AddRange(IO.File.ReadAllLines(filePath))
            Console.WriteLine("Tasks loaded from file.")
        Else
            Console.WriteLine("Task file not found. Using default tasks.")
            TaskList.AddRange({"Exercise", "Read a Book", "Drink Water", "Meditate"})
        End If
    End Sub

    'Loads rewards from file
    Private Sub LoadRewards(filePath As String)
        If IO.File.Exists(filePath) Then
            Dim lines = IO.File.ReadAllLines(filePath)
            For Each line In lines
                Dim parts = line.Split(":"c)
                ' Only lines with exactly one colon are used, so a reward name cannot contain ':';
                ' "100:Bronze" maps 100 to "Bronze". A repeated point value keeps the last line's
                ' name, and a non-numeric left part makes Integer.Parse throw.
                If parts.Length = 2 Then
                    RewardSystem(Integer.Parse(parts(0))) = parts(1)
                End If
            Next
            Console.WriteLine("Rewards loaded from file.")
        Else
            Console.WriteLine("Reward file not found. Using default rewards.")
            ' Add throws if a key already exists. InitializeGame empties RewardSystem first.
            RewardSystem.Add(100, "Bronze Trophy")
            RewardSystem.Add(250, "Silver Trophy")
            RewardSystem.Add(500, "Gold Trophy")
        End If
    End Sub

    'Finds leaderboard
    Public Function GetLeaderboard() As String
        ' Sort UserProgress dictionary by values (task completion) in descending order
        Dim sortedData As New SortedList(Of Integer, String)(Comparer(Of Integer).Create(Function(x, y) If(y.CompareTo(x) = 0, 1, y.CompareTo(x))))

        ' The comparer reverses the order and never returns 0, treating equal counts as greater.
        ' SortedList.Add therefore never sees a duplicate key, and tasks with the same count each
        ' get a row. Example: counts {A: 2, B: 5, C: 2} list B first, then both tasks with 2.
        For Each entry In UserProgress
            sortedData.Add(entry.Value, $"{entry.Key}: {entry.Value} completions")
        Next

        Dim leaderboard As New Text.StringBuilder()
        leaderboard.AppendLine("=== LEADERBOARD ===")
        ' Ranks follow row order, so tied counts still get consecutive ranks such as 2 and 3.
        Dim rank As Integer = 1

        For Each item In sortedData
            leaderboard.AppendLine($"{rank}. {item.Value}")
            rank += 1
        Next

        Return leaderboard.ToString()
    End Function

    'Predicts progress
    Public Function PredictFutureProgress(days As Integer) As List(Of String)
        ' Estimate future progress based on current completion rate
        Dim futureProgress As New List(Of String)()
        ' Divides total points by the number of tracked tasks; Math.Max keeps the divisor at least
        ' 1 when nothing is tracked. Example: {A: 3, B: 1} gives 40 / 2 = 20.
        Dim averageTasksPerDay As Double = CalculatePoints() / Math.Max(1, UserProgress.Count)

        For day As Integer = 1 To days
            ' Continuing the example, day 1 projects 20 + 40 = 60 and day 3 projects 60 + 40 =
            ' 100. CInt rounds the product to the nearest integer.
            Dim estimatedPoints As Integer = CInt(averageTasksPerDay * day) + CalculatePoints()
            Dim nextReward = RewardSystem.Keys.Where(Function(points) points > estimatedPoints).OrderBy(Function(points) points).FirstOrDefault()

            ' As in GetNextMilestone, 0 from FirstOrDefault means no threshold lies above the
            ' projection. With the default rewards, 60 points finds the 100 Bronze Trophy, while
            ' 100 finds 250, because the search is strictly greater than.
            If nextReward > 0 Then
                futureProgress.Add($"Day {day}: Projected Points = {estimatedPoints}, Next Reward = {RewardSystem(nextReward)}")
            Else
                futureProgress.Add($"Day {day}: No new rewards expected.")
            End If
        Next

        Return futureProgress
    End Function

    'Assigns streak bonus
    Public Function CalculateStreakBonus() As Integer
        ' The longest streak is the highest completion count of any task, 0 with no progress.
        Dim streakDays As Integer = UserProgress.Values.DefaultIfEmpty(0).Max()
        ' Example: counts {A: 7, B: 2} give a streak of 7 and 35 bonus points.
        Dim bonusPoints As Integer = streakDays * 5 ' Each streak day adds 5 extra points
        Return bonusPoints
    End Function

    'Rates task difficulty
    Public Function DisplayTaskDifficulty() As Dictionary(Of String, String)
        Dim taskDifficulty As New Dictionary(Of String, String)()

        For Each entry In UserProgress
            ' Higher completion counts rate as easier: 10 or more is Easy, 5 to 9 is Medium, and
            ' below 5 is Hard. Tasks never completed are not rated.
            Dim difficulty As String = If(entry.Value >= 10, "Easy", If(entry.Value >= 5, "Medium", "Hard"))
            taskDifficulty(entry.Key) = difficulty
        Next

        Return taskDifficulty
    End Function

    'Exports progress as JSON
    Public Function ExportUserDataToJson() As String
        Dim json As New Text.StringBuilder()
        json.Append("{")
        Dim isFirst As Boolean = True

        For Each entry In UserProgress
            If Not isFirst Then json.Append(",")
            ' Keys are written as they stand inside quotes with no spaces, e.g.
            ' {"Exercise":3,"Meditate":2}, the shape ImportUserDataFromJson matches. Empty
            ' progress gives {}.
            json.Append($"""{entry.Key}"":{entry.Value}")
            isFirst = False
        Next

        json.Append("}")
        Return json.ToString()
    End Function

    'Imports data in form
    Public Function ImportUserDataFromJson(json As String) As Boolean
        ' Parse simple JSON and update UserProgress
        Try
            ' Matches "name":digits with no whitespace around the colon, anywhere in the input.
            ' Text that does not match is ignored rather than rejected, so input with no matches
            ' clears progress and still returns True.
            Dim jsonPattern As String = """([^""]+)"":(\d+)"
            Dim regex As New Text.RegularExpressions.Regex(jsonPattern)
            Dim matches = regex.Matches(json)

            ' Progress is cleared before any value is parsed. A digit run too large for Integer
            ' makes Integer.Parse throw inside the loop; the Catch then returns False, with
            ' progress already cleared and holding only the pairs read before it.
            UserProgress.Clear()
            For Each match As Text.RegularExpressions.Match In matches
                Dim key = match.Groups(1).Value
                Dim value = Integer.Parse(match.Groups(2).Value)
                UserProgress(key) = value
            Next

            Return True
        Catch ex As Exception
            Console.WriteLine("JSON import failed: Invalid format.")
            Return False
        End Try
    End Function

    'Bonus based on time of day
    Public Function GetPersonalizedBonus(username As String) As Integer
        ' Personalized bonus based on username and user progress
        Dim hour As Integer = DateTime.Now.Hour
        Dim userPoints As Integer = UserProgress.Values.Sum()
        ' The sum of counts times 10 is the same total that CalculatePoints produces.
        Dim basePoints As Integer = userPoints * 10

        ' DateTime.Now gives local time, with hours 0 to 23; hours 0 to 4 fall to Case Else.
        ' Example: 40 base points give 48 in the morning, 40 in the afternoon, 44 in the evening
        ' and 38 at night.
        Select Case hour
            Case 5 To 11 ' Morning bonus
                Return CInt(basePoints * 1.2)
            Case 12 To 17 ' Afternoon base
                Return basePoints
            Case 18 To 23 ' Evening boost
                Return CInt(basePoints * 1.1)
            Case Else ' Night penalty
                Return CInt(basePoints * 0.95)
        End Select
    End Function

    'Motivational message based on progress
    Public Function GetMotivationalMessage() As String
        Dim milestones As New Dictionary(Of Integer, String) From {
            {0, "Every journey begins with a single step. Keep going!"},
            {50, "You're halfway there. Stay consistent!"},
            {100, "Amazing progress! You're unlocking your potential."},
            {200, "You're a champion! Keep pushing forward."}
        }
        Dim userPoints = CalculatePoints()
        ' Picks the largest key not above the points. Example: 120 points matches 0, 50 and 100,
        ' so the 100 message is returned. Points below 50 select key 0, and FirstOrDefault's
        ' default is also 0, which is a key here.
        Dim milestone = milestones.Keys.Where(Function(points) points <= userPoints).OrderByDescending(Function(points) points).FirstOrDefault()
        Return milestones(milestone)
    End Function

    'Suggest tasks based on past activity
    Public Function SuggestCustomTasks() As Dictionary(Of String, Integer())
        Dim suggestions As New Dictionary(Of String, Integer())
        Dim rnd As New Random()

        For Each task In TaskList
            ' VB array bounds are upper indexes, so this array holds seven scores, at indexes 0 to
            ' 6.
            Dim recommendation(6) As Integer
            For i As Integer = 0 To 6
                recommendation(i) = rnd.Next(0, 5) ' Random score between 0 and 4
            Next
            ' A task that appears twice in TaskList shares one key, and the later scores replace
            ' the earlier ones.
            suggestions(task) = recommendation
        Next

        Return suggestions
    End Function

    'Predicts choice to avoid
    Public Function PredictTaskAbandonment(accurateTasks As List(Of String)) As List(Of String)
        ' Predict tasks likely to be skipped based on partial patterns
        Dim predictedSkips As New List(Of String)()
        Dim rnd As New Random()

        For Each task In TaskList
            ' Tasks in accurateTasks are never predicted. Each other task is picked independently
            ' with about a 30% chance, so the result varies per call.
            If Not accurateTasks.Contains(task) AndAlso rnd.NextDouble() > 0.7 Then
                predictedSkips.Add(task) ' Randomly predict tasks likely to be skipped
            End If
        Next

        Return predictedSkips
    End Function

    'Show productivity based on differences
    Public Function GetProductivityScore() As Double
        ' This is total completions, not CalculatePoints, which would be ten times larger.
        Dim totalPoints As Double = UserProgress.Values.Sum()
        Dim weights As New Dictionary(Of String, Double) From {
        {"Consistency", 0.4},
        {"Variety", 0.3},
        {"Streaks", 0.3}
    }

        ' Simulated productivity factors
        Dim consistencyFactor As Double = UserProgress.Count / Math.Max(1, TaskList.Count)
        ' Keys.Count equals UserProgress.Count, so this factor equals the consistency factor
        ' above. Both divide tracked tasks by listed tasks, guarded against a zero divisor.
        Dim varietyFactor As Double = UserProgress.Keys.Count / Math.Max(1, TaskList.Count)
        ' An uninitialized Double is 0, so the streak term adds nothing to the score.
        Dim streakFactor As Double ' No streak data yet

        Dim productivityScore = (consistencyFactor * weights("Consistency")) +
                            (varietyFactor * weights("Variety")) +
                            (streakFactor * weights("Streaks"))

        ' Example: 4 listed tasks and counts {A: 3, B: 1} give factors of 0.5 and a weighted score
        ' of 0.5 × 0.4 + 0.5 × 0.3 = 0.35. The result is 4 completions × 0.35 = 1.4.
        Return totalPoints * productivityScore
    End Function

    'Provide habit advice based on usage
    Public Function GiveHabitAdvice() As String
        Dim totalTasksCompleted As Integer = UserProgress.Values.Sum()

        Dim advice As String
        ' The ranges apply to total completions: 0 to 5, 6 to 15 and 16 to 30. Anything above 30
        ' takes Case Else.
        Select Case totalTasksCompleted
            Case 0 To 5
                advice = "You're just getting started. Keep adding tasks and building habits!"
            Case 6 To 15
                advice = "Great job so far! You're forming good habits. Stay consistent!"
            Case 16 To 30
                advice = "Impressive progress! You're becoming a productivity powerhouse."
            Case Else
                advice = "Wow! You're crushing it. Keep up the amazing work!"
        End Select

        Return advice
    End Function

    'Maps each task to its completion count
    Public Function SuggestOptimalTaskOrder() As Dictionary(Of String, Integer)
        Dim taskOrder As New Dictionary(Of String, Integer)

        For Each task In UserProgress
            Dim count As Integer = 0
            ' Counts down from the completion count to 1, so the result equals the count for
            ' positive values and is 0 when the count is 0 or below. A task with 3 completions
            ' maps to 3.
            For remaining As Integer = task.Value To 1 Step -1
                count += 1
            Next
            taskOrder(task.Key) = count
        Next

        Return taskOrder
    End Function

    'Output progress with visuals
    Public Function ExportProgressReport() As String
        Dim report As New Text.StringBuilder()
        ' The output is Markdown: headings, one bullet per completed task with its name in bold,
        ' then the total points in bold.
        report.AppendLine("# Progress Report")
        report.AppendLine("## Tasks Completed")
        For Each task In UserProgress
            report.AppendLine($"- **{task.Key}**: {task.Value} times")
        Next
        report.AppendLine("## Total Points Earned")
        report.AppendLine($"**{CalculatePoints()} points**")

        Return report.ToString()
    End Function

    'User level based on points
    Public Function CalculateLevel() As Integer
        Dim points = CalculatePoints()
        Dim levels As New Dictionary(Of Integer, Integer) From {
            {1, 100},
            {2, 250},
            {3, 500},
            {4, 1000},
            {5, 2000}
        }

        Dim level As Integer = 0
        ' Thresholds are checked in the order they were added, and the loop stops at the first one
        ' not reached. Example: 300 points passes 100 and 250, fails 500, and gives level 2; below
        ' 100 points the level stays 0.
        For Each threshold In levels
            If points >= threshold.Value Then
                level = threshold.Key
            Else
                Exit For
            End If
        Next

        Return level
    End Function

    'Task competition with a friend
    Public Function GetChallengeResult(friendProgress As Dictionary(Of String, Integer)) As String
        ' Both sides are compared by total completions, not points. Equal totals, including two
        ' empty records, give the tie message.
        Dim userScore = UserProgress.Values.Sum()
        Dim friendScore = friendProgress.Values.Sum()

        If userScore > friendScore Then
            Return "You're ahead of your peer! Keep leading the way."
        ElseIf userScore < friendScore Then
            Return "Your peer is ahead. Time to catch up!"
        Else
            Return "You're neck and neck with your peer. Stay competitive!"
        End If
    End Function

    'Gets the assembly's resource manager
    Friend Shared Function GetResourceManager() As Object
        Dim executingAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        Dim fullName As String = executingAssembly.FullName
        ' FullName begins with the assembly's simple name, followed by a comma and further fields,
        ' so the first split part is that simple name.
        Dim assemblyName As String = fullName.Split(","c)(0)
        ' The base name is the simple name followed by ".g". The method is Shared and uses no
        ' tracker state, and no resource is read until the returned manager is used.
        Return New System.Resources.ResourceManager($"{assemblyName}.g", executingAssembly)
    End Function

    'Picks a random selection of tasks
    Public Function PickRandomTasks() As List(Of String)
        Dim pickedTasks As New List(Of String)()
        Dim rnd As New Random()

        For Each task In TaskList
            ' Each task is kept independently with about even odds, in list order, so the result
            ' may be empty or may hold every task.
            If rnd.NextDouble() > 0.5 Then
                pickedTasks.Add(task)
            End If
        Next

        Return pickedTasks
    End Function

    'Create a summary
    Public Function GenerateDashboardSummary() As String
        Dim dashboard As New Text.StringBuilder()
        dashboard.AppendLine("=== DASHBOARD SUMMARY ===")
        ' Every figure is recomputed from the current counts on each call, so the summary reflects
        ' progress at that moment.
        dashboard.AppendLine($"Total Tasks Completed: {UserProgress.Values.Sum()}")
        dashboard.AppendLine($"Total Points Earned: {CalculatePoints()}")
        dashboard.AppendLine($"Current Level: {CalculateLevel()}")
        dashboard.AppendLine($"Streak Bonus: {CalculateStreakBonus()} points")

        Return dashboard.ToString()
    End Function

    'Feedback from last session's reviews
    Public Function AnalyzeSentimentFromFeedback(feedback As Dictionary(Of String, String)) As Dictionary(Of String, String)
        ' Analyze feedback and assign positive, neutral, or negative sentiment
        Dim sentimentResults As New Dictionary(Of String, String)()

        ' Simple sentiment analysis logic
        Dim positiveWords As New List(Of String) From {"great", "fun", "exciting", "rewarding", "enjoyable"}
        Dim negativeWords As New List(Of String) From {"boring", "difficult", "stressful", "tedious", "overwhelming"}

        For Each entry In feedback
            Dim userSentiment As String
            ' Lowercasing makes the matching case-insensitive. Matching is by substring, so "fun"
            ' also matches "funny".
            Dim feedbackText As String = entry.Value.ToLower()

            ' Each word counts once however often it appears. Example: "Great but tedious, so
            ' tedious" scores 1 positive and 1 negative, so it is Neutral.
            Dim positiveCount = positiveWords.Where(Function(word) feedbackText.Contains(word)).Count()
            Dim negativeCount = negativeWords.Where(Function(word) feedbackText.Contains(word)).Count()

            If positiveCount > negativeCount Then
                userSentiment = "Positive"
            ElseIf negativeCount > positiveCount Then
                userSentiment = "Negative"
            Else
                userSentiment = "Neutral"
            End If

            sentimentResults(entry.Key) = userSentiment
        Next

        Return sentimentResults
    End Function

    'Auto-adjust topic weight based on commitment
    Public Function AdjustTaskWeightBasedOnMomentum(taskName As String) As Integer
        ' Adjust task weight dynamically based on user momentum and past performance
        Dim currentMomentum As Integer = If(UserProgress.ContainsKey(taskName), UserProgress(taskName), 0)
        ' The weight is 1 + count/10, clamped to the range 0.5 to 1.5. Example: 3 completions give
        ' 1.3 and CInt(3.9) = 4; 8 completions give 1.8, capped to 1.5, for 12 points. An unknown
        ' task has 0 completions and returns 0.
        Dim adjustedWeight As Double = Math.Min(1.5, Math.Max(0.5, 1.0 + (currentMomentum / 10.0)))

        ' Adjust task points based on the calculated weight
        Dim adjustedPoints As Integer = CInt(currentMomentum * adjustedWeight)
        Return adjustedPoints
    End Function

    'Text progress bar
    Public Function GenerateProgressVisualization() As String
        ' Create a basic text-based visualization of task progress
        Dim visualization As New Text.StringBuilder()
        Dim completedTasks As Integer = UserProgress.Values.Sum()

        visualization.AppendLine("=== PROGRESS VISUALIZATION ===")
        visualization.AppendLine($"Total Tasks Completed: {completedTasks}")
        ' The bar is always 50 characters wide between the brackets. Example: 12 completions give
        ' 12 '#' and 38 spaces, and anything above 50 fills the bar.
        visualization.AppendLine("[ " & New String("#"c, Math.Min(50, completedTasks)) & New String(" "c, 50 - Math.Min(50, completedTasks)) & " ]")

        Return visualization.ToString()
    End Function

    'Point values,randomly adjust
    Public Function AssignDynamicTaskValues(tasks As List(Of String)) As Dictionary(Of String, Integer)
        Dim taskValues As New Dictionary(Of String, Integer)
        Dim rnd As New Random()

        ' Assign random values to tasks dynamically each session
        For Each task In tasks
            ' Random.Next's upper bound is exclusive, so values run from 1 to 9. A name repeated
            ' in the list keeps its last draw.
            taskValues(task) = rnd.Next(1, 10)
        Next

        Return taskValues
    End Function

    'Reward points based on realtime conditions
    Public Function CalculateTimeBasedBonus(timezone As String) As Integer
        ' Adjust points based on current time in user's timezone
        Dim userTime As DateTime = TimeZoneInfo.ConvertTimeBySystemTimeZoneId(DateTime.UtcNow, timezone)
        Dim hour As Integer = userTime.Hour

        ' The timezone argument must be a system time zone id; an id the system does not know
        ' makes the conversion above throw before any bonus is computed.
        Dim bonusPoints As Integer = 0
        ' Hours 0 to 5 take the penalty. Example: 120 points at 08:00 local time returns 140, and
        ' at 03:00 returns 115.
        Select Case hour
            Case 6 To 12
                bonusPoints += 20 ' Morning Bonus
            Case 13 To 18
                bonusPoints += 10 ' Afternoon Bonus
            Case 19 To 23
                bonusPoints += 15 ' Evening Bonus
            Case Else
                bonusPoints -= 5 ' Late-Night Penalty
        End Select

        Return bonusPoints + CalculatePoints()
    End Function

    'Display your rank
    Public Function CompareWithFriendsLeaderboard(friendsLeaderboard As Dictionary(Of String, Dictionary(Of String, Integer))) As String
        Dim comparison As New Text.StringBuilder()
        comparison.AppendLine("=== LEADERBOARD COMPARISON ===")

        Dim allParticipants As New Dictionary(Of String, Integer)
        ' The user is added first under the key "You", and a friend with that same key replaces it
        ' through the indexer below. Totals are completion counts, although they are printed as
        ' points.
        allParticipants.Add("You", UserProgress.Values.Sum())

        For Each [friend] In friendsLeaderboard
            allParticipants([friend].Key) = [friend].Value.Values.Sum()
        Next

        ' OrderByDescending is stable, so on a tie the user, added first, ranks above friends, and
        ' friends keep the input's enumeration order.
        Dim sortedLeaderboard = allParticipants.OrderByDescending(Function(x) x.Value)
        Dim rank As Integer = 1

        For Each participant In sortedLeaderboard
            comparison.AppendLine($"{rank}. {participant.Key}: {participant.Value} points")
            rank += 1
        Next

        Return comparison.ToString()
    End Function

    'Show how many days you need
    Public Function EstimateDaysToFormHabit(taskName As String) As String
        Dim targetDays As Integer = 66 ' Average number of days to form a habit
        ' The completion count is used as the number of days. Example: 20 completions leave 46
        ' more days, and 66 or more report the habit formed.
        Dim currentStreak As Integer = If(UserProgress.ContainsKey(taskName), UserProgress(taskName), 0)

        If currentStreak >= targetDays Then
            Return $"You've formed a habit for '{taskName}'!"
        Else
            Dim daysNeeded As Integer = targetDays - currentStreak
            Return $"You need {daysNeeded} more days to form a habit for '{taskName}'."
        End If
    End Function

    'Suggest based on user schedule
    Public Function GenerateWeeklyPlan() As Dictionary(Of DateTime, List(Of String))
        Dim weeklyPlan As New Dictionary(Of DateTime, List(Of String))
        Dim rnd As New Random()
        Dim startDate As DateTime = DateTime.Today

        For i As Integer = 0 To 6
            Dim dayPlan As New List(Of String)
            ' The upper bound is exclusive, so each day gets 1 to 3 tasks, and a task can repeat
            ' within a day.
            Dim taskCount As Integer = rnd.Next(1, 4) ' Assign 1-3 tasks per day

            For j As Integer = 1 To taskCount
                ' With an empty TaskList, Next(0, 0) returns 0 and indexing throws, so at least
                ' one task must be listed.
                dayPlan.Add(TaskList(rnd.Next(0, TaskList.Count)))
            Next

            ' The keys are midnight dates from today through six days later.
            weeklyPlan(startDate.AddDays(i)) = dayPlan
        Next

        Return weeklyPlan
    End Function

    'Budget task list to manage time optimally
    Public Function OptimizeDailySchedule(availableTime As Integer) As Dictionary(Of String, Integer)
        Dim optimizedSchedule As New Dictionary(Of String, Integer)
        Dim rnd As New Random()

        For Each task In TaskList
            ' The cap is the time still left after earlier tasks, divided by the full task count
            ' and rounded by CInt. Random.Next excludes the cap, and returns 1 when the cap is 1.
            ' Example: 60 minutes over 4 tasks caps the first task at 15, so it gets 1 to 14; if
            ' it draws 10, the next cap is CInt(12.5) = 12. An empty TaskList skips the loop and
            ' returns an empty schedule.
            Dim taskTime As Integer = rnd.Next(1, CInt(Math.Max(1, availableTime / TaskList.Count)))
            optimizedSchedule(task) = taskTime
            availableTime -= taskTime
        Next

        Return optimizedSchedule
    End Function

    'Figure out badges based on performance
    Public Function AssignAchievementBadges() As Dictionary(Of String, String)
        ' Return a Dictionary of achievements unlocked
        Dim badges As New Dictionary(Of String, String)()
        ' Badges are cumulative: 600 points earn Explorer, Adventurer and Champion, and below 100
        ' points the result is empty.
        Dim totalPoints As Integer = CalculatePoints()

        ' Check achievements
        If totalPoints >= 100 Then badges.Add("Explorer", "Completed 100 points!")
        If totalPoints >= 250 Then badges.Add("Adventurer", "Completed 250 points!")
        If totalPoints >= 500 Then badges.Add("Champion", "Completed 500 points!")
        If totalPoints >= 1000 Then badges.Add("Legend", "Completed 1000 points!")

        Return badges
    End Function

End Class
