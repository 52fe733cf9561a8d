' Drives the real Form1 the way a player does: difficulty buttons, board buttons and the list,
' found by name and clicked with PerformClick.
Public Class Form1Tests
	Implements IDisposable

	''' <summary>
	''' xUnit builds a new instance of this class for every test, so each test drives its own fresh
	''' form.
	''' </summary>
	Private ReadOnly gameForm As New Blip.Form1()

	Public Sub New()
		' PerformClick only raises Click on a button that can be selected, which needs the form
		' shown.
		gameForm.Show()
	End Sub

	Public Sub Dispose() Implements IDisposable.Dispose
		gameForm.Close()
		gameForm.Dispose()
	End Sub

	Private Function Find(ByVal name As String) As Control
		' Searching all children reaches buttons nested inside containers such as BoardBox, and an
		' unknown name throws on the (0) index.
		Return gameForm.Controls.Find(name, True)(0)
	End Function

	''' <summary>Board button of 0-based row and column: btn1A is the top left one.</summary>
	Private Function Cell(ByVal row As Integer, ByVal column As Integer) As Button
		' Row 2, column 3 gives "btn3D", and columns 0 to 8 map to the letters A to I.
		Return Find("btn" & (row + 1) & Chr(65 + column))
	End Function

	Private Function ListLines() As String()
		Dim list As ListBox = Find("lstGameText")
		' Returns a snapshot array, so lines taken before a click can be compared with the list
		' after it.
		Return list.Items.Cast(Of Object)().Select(Function(o) o.ToString()).ToArray()
	End Function

	Private Sub Choose(ByVal difficulty As String)
		CType(Find(difficulty), Button).PerformClick()
	End Sub

	<Fact>
	Public Sub StartShowsRulesAndDifficultyButtons()
		Assert.Equal("Game Rules:", ListLines()(0))
		Assert.False(Find("BoardBox").Visible)
		For Each name In {"btnEasy", "btnModerate", "btnHard", "btnVeryHard"}
			Assert.True(Find(name).Visible, name)
		Next
	End Sub

	<Theory>
	<InlineData("btnEasy", 3)>
	<InlineData("btnModerate", 5)>
	<InlineData("btnHard", 7)>
	<InlineData("btnVeryHard", 9)>
	Public Sub DifficultyShowsBoardOfItsSize(ByVal difficulty As String, ByVal size As Integer)
		Choose(difficulty)
		Assert.True(Find("BoardBox").Visible)
		For Each name In {"btnEasy", "btnModerate", "btnHard", "btnVeryHard"}
			Assert.False(Find(name).Visible, name)
		Next
		For row = 0 To 8
			For column = 0 To 8
				Dim inside As Boolean = row < size And column < size
				' Cells inside the board start with codes that alternate on the 9-wide index:
				' (1,1) is 10 Mod 2 = "0" and (0,1) is 1 Mod 2 = "1". Unused cells read "99".
				Assert.Equal(If(inside, ((row * 9 + column) Mod 2).ToString(), "99"), Cell(row, column).Text)
			Next
		Next
		' Very hard fills all nine rows, so only smaller boards have a first unused row to check.
		If size < 9 Then
			Dim outside As Button = Cell(size, 0)
			Assert.Equal(Drawing.Color.White, outside.ForeColor)
			Assert.Equal(Drawing.Color.White, outside.BackColor)
			Dim before = ListLines()
			outside.PerformClick()
			Assert.Equal("99", outside.Text)
			Assert.Equal(before, ListLines())
		End If
	End Sub

	<Fact>
	Public Sub MoveClaimsFlipsNeighboursAndPassesTurn()
		Choose("btnEasy")
		' (1,1) holds code 0, so it is claimed "R". Its four side neighbours all held 1 and flip
		' to 0, while the diagonal (0,0) is left alone.
		Cell(1, 1).PerformClick()
		Assert.Equal("R", Cell(1, 1).Text)
		For Each neighbour In {Cell(0, 1), Cell(2, 1), Cell(1, 0), Cell(1, 2)}
			Assert.Equal("0", neighbour.Text)
		Next
		Assert.Equal("0", Cell(0, 0).Text)
		Assert.Contains("Red Player's Score: 1", ListLines())
		Assert.Contains("It is the Black Player's turn.", ListLines())

		' A claimed square does nothing and the turn stays.
		Cell(1, 1).PerformClick()
		Assert.Contains("It is the Black Player's turn.", ListLines())
		Assert.Equal("0", Cell(0, 1).Text)
	End Sub

	<Fact>
	Public Sub NeighboursPastTheEdgeOrClaimedKeepTheirCodes()
		Choose("btnEasy")
		Cell(2, 2).PerformClick()
		Assert.Equal("99", Cell(3, 2).Text)
		Assert.Equal("99", Cell(2, 3).Text)
		Assert.Equal("R", Cell(2, 2).Text)
		' (2,1) was flipped from 1 to 0 above, so it is claimed red too, and (2,2) stays red.
		Cell(2, 1).PerformClick()
		Assert.Equal("R", Cell(2, 1).Text)
		Assert.Equal("R", Cell(2, 2).Text)
		' (1,1) was flipped from 0 to 1, so it is claimed black.
		Cell(1, 1).PerformClick()
		' The letter follows the cell's code, not the turn: this move and the one before fall to
		' different players, yet code 0 gave "R" and code 1 gives "B".
		Assert.Equal("B", Cell(1, 1).Text)
		Assert.Contains("Black Player's Score: 1", ListLines())
		' Three valid moves starting with Red leave the turn with Black.
		Assert.Contains("It is the Black Player's turn.", ListLines())
	End Sub

	<Fact>
	Public Sub FullBoardNamesTheWinner()
		Choose("btnEasy")
		For row = 0 To 2
			For column = 0 To 2
				' The round message must not appear until the ninth and last cell is claimed.
				Assert.DoesNotContain("You completed this round.", ListLines())
				Cell(row, column).PerformClick()
			Next
		Next
		Dim lines = ListLines()
		Assert.Equal("You completed this round.", lines(0))
		Assert.Equal("The Red Player", lines(2))
	End Sub

	<Fact>
	Public Sub ListClickStartsNewGame()
		Choose("btnEasy")
		Cell(1, 1).PerformClick()
		' Setting SelectedIndex raises the list's selection change, which resets the form to the
		' start screen.
		CType(Find("lstGameText"), ListBox).SelectedIndex = 0
		Assert.False(Find("BoardBox").Visible)
		Assert.True(Find("btnEasy").Visible)
		Assert.Equal("Game Rules:", ListLines()(0))

		Choose("btnModerate")
		' The new board starts from fresh codes: (1,1) was "R" and (0,1) had been flipped to 0
		' before the reset.
		Assert.Equal("0", Cell(1, 1).Text)
		Assert.Equal("1", Cell(0, 1).Text)
		Cell(0, 0).PerformClick()
		Assert.Contains("It is the Black Player's turn.", ListLines())
	End Sub
End Class
