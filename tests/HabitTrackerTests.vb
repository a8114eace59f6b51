' Tests of the HabitTracker jobs
Public Class HabitTrackerTests
    ' Defaults without the files, the files when present, and a second InitializeGame loads afresh
    <Fact>
    Sub StartsGameFromFilesOrDefaults()
        ' Declared outside the lambdas so that the tracker each lambda builds is still reachable
        ' for the assertions after Capture returns.
        Dim tracker As HabitTracker = Nothing
        ' Neither tasks.txt nor rewards.txt exists yet, so this first run uses the default tasks
        ' and rewards.
        Dim printed = Capture(Sub()
                                  tracker = New HabitTracker()
                                  tracker.InitializeGame()
                                  tracker.DisplayRewards()
                              End Sub)
        ' The game counts as loaded even when both files are missing and the defaults are used.
        Assert.True(tracker.IsGameLoaded())
        Assert.Contains("Task file not found. Using default tasks.", printed)
        Assert.Contains("Points Required: 100, Reward: Bronze Trophy", printed)

        ' The relative names resolve against the working directory, which is where InitializeGame
        ' reads them from. A line such as 20:Cookie becomes a reward that needs 20 points.
        File.WriteAllLines("tasks.txt", {"Run", "Swim"})
        File.WriteAllLines("rewards.txt", {"20:Cookie"})
        ' Finally removes the files even when a step fails, because a leftover file would break
        ' the first half of the next run, which expects the files to be absent.
        Try
            printed = Capture(Sub()
                                  tracker = New HabitTracker()
                                  tracker.InitializeGame()
                                  ' Run came from tasks.txt, so adding it again is refused.
                                  tracker.AddTask("Run")
                                  tracker.CompleteTask("Run")
                                  ' Exercise is a default task, so refusing it shows that the
                                  ' file's list replaced the defaults rather than adding to them.
                                  tracker.CompleteTask("Exercise")
                                  tracker.DisplayRewards()
                              End Sub)
        Finally
            File.Delete("tasks.txt")
            File.Delete("rewards.txt")
        End Try
        ' printed was reassigned, so these checks see only the second run's output and not the
        ' Bronze Trophy line from the first run.
        Assert.Contains("Task already exists.", printed)
        Assert.Contains("Invalid task name.", printed)
        Assert.Contains("Points Required: 20, Reward: Cookie", printed)
        Assert.DoesNotContain("Bronze Trophy", printed)
        ' One of two tasks tracked gives 0.5 * 0.4 + 0.5 * 0.3; a task list loaded twice halves it.
        Assert.Equal(0.35, tracker.GetProductivityScore(), 6)
    End Sub

    ' Tasks are added once, unknown names are refused, and a reset clears the progress
    <Fact>
    Sub TracksTasks()
        Dim tracker = MakeTracker()
        Dim printed = Capture(Sub()
                                  tracker.AddTask("Swim")
                                  tracker.AddTask("Swim")
                                  ' The second completion raises the count to 2. The refused name
                                  ' Fly gets no entry in the progress.
                                  tracker.CompleteTask("Swim")
                                  tracker.CompleteTask("Swim")
                                  tracker.CompleteTask("Fly")
                                  tracker.ViewProgress()
                              End Sub)
        Assert.Contains("Task added: Swim", printed)
        Assert.Contains("Task already exists.", printed)
        Assert.Contains("Invalid task name.", printed)
        Assert.Contains("Swim: Completed 2 times", printed)
        Assert.DoesNotContain("Fly:", printed)

        printed = Capture(Sub()
                              ' After the reset, ViewProgress prints no task lines and the points
                              ' fall to 0.
                              tracker.ResetGame()
                              tracker.ViewProgress()
                          End Sub)
        Assert.Contains("User progress has been reset.", printed)
        Assert.DoesNotContain("Swim:", printed)
        Assert.Equal(0, tracker.CalculatePoints())
    End Sub

    ' Progress saved to a file comes back in another tracker; a missing file is reported
    <Fact>
    Sub SavesAndLoadsProgress()
        ' The two trackers start with different counts so the checks can show that loading
        ' replaces progress. The loaded tracker ends with Exercise 3 and Read a Book 2, which is 5
        ' completions at 10 points each, and its own 7 are discarded.
        Dim saved = MakeTracker(3, 2)
        Dim loaded = MakeTracker(7)
        ' GetTempFileName creates an empty file, which SaveGame then writes over.
        Dim path = IO.Path.GetTempFileName()
        Dim printed = Capture(Sub()
                                  saved.SaveGame(path)
                                  loaded.LoadGame(path)
                                  ' This load prints "File not found.", and the 50 points
                                  ' afterwards show that the progress from the previous load is
                                  ' kept.
                                  loaded.LoadGame(path & ".missing")
                              End Sub)
        File.Delete(path)
        Assert.Contains("File not found.", printed)
        Assert.Equal(50, loaded.CalculatePoints())
        Assert.Equal("Top Task: Exercise (Completed 3 times)", loaded.GetTopTaskHighlight())
    End Sub

    ' Exported JSON imports into another tracker; a count too large for Integer is refused
    <Fact>
    Sub ExportsAndImportsJson()
        Dim json = MakeTracker(3, 2).ExportUserDataToJson()
        Assert.Equal("{""Exercise"":3,""Read a Book"":2}", json)
        Dim other = MakeTracker(7)
        ' Importing overwrites the target's Exercise 7, since the target's export afterwards
        ' matches the source exactly.
        Assert.True(other.ImportUserDataFromJson(json))
        Assert.Equal(json, other.ExportUserDataToJson())

        ' Starts True, so the False asserted below proves that the import's result was actually
        ' assigned.
        Dim result = True
        ' 99999999999 is above Integer.MaxValue (2147483647), so the import fails and returns
        ' False.
        Dim printed = Capture(Sub() result = other.ImportUserDataFromJson("{""Exercise"":99999999999}"))
        Assert.False(result)
        Assert.Contains("JSON import failed: Invalid format.", printed)
    End Sub

    ' 170 points reach level 1, the first badge and reward, and the Silver Trophy is next
    <Fact>
    Sub GivesPointsLevelsAndRewards()
        ' 12 + 5 = 17 completions at 10 points each give 170.
        Dim tracker = MakeTracker(12, 5)
        Assert.Equal(170, tracker.CalculatePoints())
        Assert.True(tracker.CheckRewardEligibility(100))
        Assert.False(tracker.CheckRewardEligibility(250))
        ' 170 is past the 100-point Bronze Trophy, so the next milestone is the 250-point Silver
        ' Trophy.
        Assert.Equal("Next Milestone: 250 points for Silver Trophy", tracker.GetNextMilestone())
        Assert.Contains(tracker.GetRandomReward(), {"Bronze Trophy", "Silver Trophy", "Gold Trophy"})
        Assert.Equal(1, tracker.CalculateLevel())
        Assert.Equal({"Explorer"}, tracker.AssignAchievementBadges().Keys)
        Dim printed = Capture(Sub()
                                  tracker.CheckAchievements()
                                  tracker.DisplayRewards()
                              End Sub)
        ' Read a Book has exactly 5 completions and still earns the 5+ line, so the mark is
        ' inclusive.
        Assert.Contains("Master of Exercise (Completed 10+ times)", printed)
        Assert.Contains("Pro at Read a Book (Completed 5+ times)", printed)
        Assert.Contains("Points Required: 500, Reward: Gold Trophy", printed)

        ' 51 completions give 510 points, which is past Gold's 500, so no milestone remains.
        Dim top = MakeTracker(51)
        Assert.Equal("No more milestones available.", top.GetNextMilestone())
        Assert.Equal(3, top.CalculateLevel())
    End Sub

    ' The reports show 9 completions, 90 points and a streak bonus of 5 a day of the longest streak
    <Fact>
    Sub ReportsProgress()
        ' 3 + 6 = 9 completions, worth 90 points.
        Dim tracker = MakeTracker(3, 6)
        Dim dashboard = tracker.GenerateDashboardSummary()
        Assert.Contains("Total Tasks Completed: 9", dashboard)
        Assert.Contains("Total Points Earned: 90", dashboard)
        ' Read a Book's 6 completions at 5 points each give 30.
        Assert.Contains("Streak Bonus: 30 points", dashboard)
        Assert.Equal(0, MakeTracker().CalculateStreakBonus())
        Dim report = tracker.ExportProgressReport()
        Assert.Contains("- **Read a Book**: 6 times", report)
        Assert.Contains("**90 points**", report)
        ' The bar is 50 characters between the brackets: 9 filled and 41 blank here.
        Assert.Contains("[ " & New String("#"c, 9) & New String(" "c, 41) & " ]", tracker.GenerateProgressVisualization())
        ' Tasks are sorted by completions, highest first, and \r?\n accepts either newline
        ' convention.
        Assert.Matches("1\. Read a Book: 6 completions\r?\n2\. Exercise: 3 completions", tracker.GetLeaderboard())
        Assert.Equal("Top Task: Read a Book (Completed 6 times)", tracker.GetTopTaskHighlight())
        Assert.Equal("No tasks completed yet.", MakeTracker().GetTopTaskHighlight())
    End Sub

    ' Advice, difficulty and estimates follow the completions
    <Fact>
    Sub GivesAdviceAndEstimates()
        Dim tracker = MakeTracker(6, 3)
        Assert.StartsWith("Great job so far!", tracker.GiveHabitAdvice())
        Assert.Equal("You're halfway there. Stay consistent!", tracker.GetMotivationalMessage())
        ' 66 completions form a habit, so Exercise has 66 − 6 = 60 days left. At 66 completions
        ' the message changes.
        Assert.Equal("You need 60 more days to form a habit for 'Exercise'.", tracker.EstimateDaysToFormHabit("Exercise"))
        Assert.Equal("You've formed a habit for 'Exercise'!", MakeTracker(66).EstimateDaysToFormHabit("Exercise"))
        Dim difficulty = tracker.DisplayTaskDifficulty()
        ' Fewer completions rate a task harder: 6 gives Medium and 3 gives Hard.
        Assert.Equal("Medium", difficulty("Exercise"))
        Assert.Equal("Hard", difficulty("Read a Book"))
        ' Two of four tasks tracked: 0.5 * 0.4 + 0.5 * 0.3 = 0.35 for each of 9 completions.
        Assert.Equal(3.15, tracker.GetProductivityScore(), 6)
        ' Entry 0 is Day 1 and entry 9 is Day 10. Day 1's 135 points are past Bronze, so Silver is
        ' the next reward, and by Day 10 no new reward is expected.
        Dim forecast = tracker.PredictFutureProgress(10)
        Assert.Equal("Day 1: Projected Points = 135, Next Reward = Silver Trophy", forecast(0))
        Assert.Equal("Day 10: No new rewards expected.", forecast(9))
        Assert.Equal(9, tracker.AdjustTaskWeightBasedOnMomentum("Exercise"))
        Assert.Equal(4, tracker.AdjustTaskWeightBasedOnMomentum("Read a Book"))
        ' Only tasks with completions appear, each with its count.
        Assert.Equal(New Dictionary(Of String, Integer) From {{"Exercise", 6}, {"Read a Book", 3}}, tracker.SuggestOptimalTaskOrder())
    End Sub

    ' A friend is compared by completions, as on the leaderboard
    <Fact>
    Sub ComparesWithFriends()
        Dim tracker = MakeTracker(6, 3)
        Dim same As New Dictionary(Of String, Integer) From {{"Exercise", 6}, {"Read a Book", 3}}
        ' Only the peer's total is compared with the own 9 completions: 6 + 3 ties, 10 is ahead
        ' and 8 is behind.
        Assert.Equal("You're neck and neck with your peer. Stay competitive!", tracker.GetChallengeResult(same))
        Assert.Equal("Your peer is ahead. Time to catch up!", tracker.GetChallengeResult(New Dictionary(Of String, Integer) From {{"Run", 10}}))
        Assert.Equal("You're ahead of your peer! Keep leading the way.", tracker.GetChallengeResult(New Dictionary(Of String, Integer) From {{"Run", 8}}))
        Dim friends As New Dictionary(Of String, Dictionary(Of String, Integer)) From {
            {"Ann", New Dictionary(Of String, Integer) From {{"Run", 12}}},
            {"Bob", New Dictionary(Of String, Integer) From {{"Run", 4}}}
        }
        ' The own total appears as You and is ranked with the friends' totals, highest first.
        Assert.Matches("1\. Ann: 12 points\r?\n2\. You: 9 points\r?\n3\. Bob: 4 points", tracker.CompareWithFriendsLeaderboard(friends))
    End Sub

    ' Random plans and picks stay within the task list and their bounds
    <Fact>
    Sub PlansAndPicksWithinBounds()
        Dim tracker = MakeTracker(2, 1)
        Dim tasks = {"Exercise", "Read a Book", "Drink Water", "Meditate"}
        Dim suggestions = tracker.SuggestCustomTasks()
        Assert.Equal(tasks, suggestions.Keys)
        ' Each task gets seven scores, each from 0 to 4.
        Assert.All(suggestions.Values, Sub(scores) Assert.True(scores.Length = 7 AndAlso scores.All(Function(s) s >= 0 AndAlso s <= 4)))
        Assert.Empty(tracker.PredictTaskAbandonment(tasks.ToList()))
        ' Assert.All passes on an empty result, so this only checks that any returned names are
        ' default tasks.
        Assert.All(tracker.PredictTaskAbandonment(New List(Of String)), Sub(t) Assert.Contains(t, tasks))
        Assert.All(tracker.PickRandomTasks(), Sub(t) Assert.Contains(t, tasks))
        Dim plan = tracker.GenerateWeeklyPlan()
        ' The plan is keyed by today and the six days after it, in that order.
        Assert.Equal(Enumerable.Range(0, 7).Select(Function(d) DateTime.Today.AddDays(d)), plan.Keys)
        Assert.All(plan.Values, Sub(day) Assert.True(day.Count >= 1 AndAlso day.Count <= 3 AndAlso day.All(Function(t) tasks.Contains(t))))
        Dim schedule = tracker.OptimizeDailySchedule(60)
        Assert.Equal(tasks, schedule.Keys)
        Assert.True(schedule.Values.All(Function(m) m >= 1) AndAlso schedule.Values.Sum() <= 60)
        Assert.All(tracker.AssignDynamicTaskValues(tasks.ToList()).Values, Sub(v) Assert.InRange(v, 1, 9))
        Assert.InRange(tracker.GenerateDailyChallengeReward(), 0, 2)
    End Sub

    ' The bonuses follow the hour of the day
    <Fact>
    Sub GivesTimeOfDayBonuses()
        Dim tracker = MakeTracker(1)
        ' The hour is read before the call. Hours 5 to 11 expect 12, hour 18 onward expects 11,
        ' and any other hour expects 10, so hour 20 expects 11.
        Dim hour = DateTime.Now.Hour
        Dim expected = If(hour >= 5 AndAlso hour <= 11, 12, If(hour >= 18, 11, 10))
        Assert.Equal(expected, tracker.GetPersonalizedBonus("Ann2026"))
        Dim utcHour = DateTime.UtcNow.Hour
        ' The UTC hour maps to 20, 10, 15 or −5, and the method adds 10, so at UTC hour 3 it
        ' returns 5.
        Dim bonus = If(utcHour >= 6 AndAlso utcHour <= 12, 20, If(utcHour >= 13 AndAlso utcHour <= 18, 10, If(utcHour >= 19, 15, -5)))
        Assert.Equal(bonus + 10, tracker.CalculateTimeBasedBonus("UTC"))
    End Sub

    ' Usernames are 3 to 20 letters or digits
    <Fact>
    Sub ValidatesUsernames()
        Dim tracker = MakeTracker()
        Assert.True(tracker.ValidateUsername("Ann2026"))
        ' "ab" has too few characters, and the underscore in "ann_smith" is neither a letter nor a
        ' digit.
        Assert.False(tracker.ValidateUsername("ab"))
        Assert.False(tracker.ValidateUsername("ann_smith"))
    End Sub

    ' Feedback is rated by its positive and negative words
    <Fact>
    Sub RatesFeedback()
        Dim feedback As New Dictionary(Of String, String) From {
            {"Ann", "Great and FUN"},
            {"Bob", "Boring, tedious, but fun"},
            {"Cy", "It was fine"}
        }
        Dim sentiment = MakeTracker().AnalyzeSentimentFromFeedback(feedback)
        ' Ann's feedback has only positive words, Bob's two negative words outweigh his one
        ' positive word, and Cy's feedback has neither kind.
        Assert.Equal("Positive", sentiment("Ann"))
        Assert.Equal("Negative", sentiment("Bob"))
        Assert.Equal("Neutral", sentiment("Cy"))
    End Sub
End Class
