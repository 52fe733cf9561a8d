' Runs a two-player grid game on a Windows form: a 9x9 integer array holds each cell's state, and
' bindGrid copies that array onto 81 buttons inside BoardBox. A difficulty button sets the
' inclusive bounds of the playable square and rebuilds the array. A cell click turns the button's
' position in BoardBox.Controls into a row and column and toggles the turn flag; playGame then
' updates the array through movePiece and checkGameOver and repaints with bindGrid. Every method
' shares the same cell codes: 0 and 1 are unclaimed cells drawn black and red, 2 and 3 are claimed
' cells drawn as R and B, and 99 marks cells outside the bounds. Selecting a line in the text list
' goes back to the difficulty choice.
Namespace Blip
	Partial Class Form1

		Public Sub New()
			MyBase.New()

			'This call is required by the Windows Form Designer.
			InitializeComponent()

			'Add any initialization after the InitializeComponent() call

		End Sub

		''' <summary>
		''' Entry point; STAThread gives the UI thread the single-threaded apartment that Windows
		''' Forms needs, and Application.Run blocks until the form closes.
		''' </summary>
		<STAThread()> _
		Public Shared Sub Main()
			Application.Run(New Form1())
		End Sub


		''' <summary>
		''' Set to 1, 2, 3 or 5 by the difficulty buttons, alongside the board bounds.
		''' </summary>
		Dim ChallengeLevel As Integer = 0
		''' <summary>
		''' Set only by checkGameOver, once every playable cell is claimed, and cleared only when
		''' the list is clicked to restart; while it is True, clicks no longer change the board.
		''' </summary>
		Dim gameOver As Boolean = False		'Used to check if the game is over
		''' <summary>
		''' Row, then column, of the last accepted click; written by button_Click and read by
		''' movePiece.
		''' </summary>
		Dim intendedPosition() As Integer = {1, 0}		'Used to save the intended position of a player's choice
		''' <summary>
		''' Set True by each accepted click; playGameLogic applies a move only while it is True.
		''' </summary>
		Dim intendedPositionChange As Boolean = False		'Used to have a player's choice take effect at reasonable times
		''' <summary>
		''' Toggled before each move is applied, so the turn message shown after a click reflects
		''' the new value; restored to True on restart.
		''' </summary>
		Dim firstPlayerTurn As Boolean = True		'Interate between players
		''' <summary>
		''' Both scores are recounted from the array on every playGameLogic call rather than kept as
		''' running totals.
		''' </summary>
		Dim RedScore As Integer = 0			'Score of red player
		Dim BlackScore As Integer = 0			'Score of black player
		''' <summary>
		''' Indexed as (row, column). Form1_Load overwrites these literal values before the first
		''' paint, so only the 9x9 shape matters.
		''' </summary>
		Dim currentNumberLayout(,) As Integer = {{1, 2, 3, 4, 5, 6, 7, 8, 9}, _
												 {1, 2, 3, 4, 5, 6, 7, 8, 9}, _
												 {1, 2, 3, 4, 5, 6, 7, 8, 9}, _
												 {1, 2, 3, 4, 5, 6, 7, 8, 9}, _
												 {1, 2, 3, 4, 5, 6, 7, 8, 9}, _
												 {1, 2, 3, 4, 5, 6, 7, 8, 9}, _
												 {1, 2, 3, 4, 5, 6, 7, 8, 9}, _
												 {1, 2, 3, 4, 5, 6, 7, 8, 9}, _
												 {1, 2, 3, 4, 5, 6, 7, 8, 9}}		'Places holder for boards
		''' <summary>
		''' Row 0 holds the minimum row and column and row 1 the inclusive maximum; Easy, for
		''' example, sets {{0,0},{2,2}}, which gives a 3x3 playable corner of the 9x9 array.
		''' </summary>
		Public boardGameBounds(,) As Integer = {{0, 0}, {8, 8}}	'Bounds for the board

		''' <summary>
		''' Shows the rules, hides the board until a difficulty is chosen, and seeds the array the
		''' same way resetBoard does.
		''' </summary>
		Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			lstGameText.Items.Clear()
			lstGameText.Items.Add("Game Rules:")
			lstGameText.Items.Add("To win, you must have more squares of your color than ")
			lstGameText.Items.Add("your opponent.  If you click on a square, it will become")
			lstGameText.Items.Add("your color.  Each square next to it will alternate from")
			lstGameText.Items.Add("the previous color.  Once a square has been clicked,")
			lstGameText.Items.Add("it can't be changed.")
			lstGameText.Items.Add(" ")
			lstGameText.Items.Add("Made by Sam Porter, www.porterplay.example")
			lstGameText.Items.Add("Last edited: November 25, 2006")
			BoardBox.Visible = False
			Dim iteration As Integer = 0
			' Builds a checkerboard from the parity of the flat index 0..80, where row =
			' Floor(i/9) and column = i Mod 9. Vertical neighbours differ by 9, an odd step, so
			' they alternate as well: (0,0) gets 0 and (1,0), at index 9, gets 1.
			For iteration = 0 To 80
				If (iteration Mod 2) = 1 Then
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 1
				Else
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 0
				End If

			Next

			' Marks every cell beyond the maximum row or column as 99; at load the bounds are
			' still 8,8, so no cell is marked yet.
			For iteration = 0 To 80
				If Math.Floor(iteration / 9) > boardGameBounds(1, 0) Then
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 99
				ElseIf iteration Mod 9 > boardGameBounds(1, 1) Then
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 99
				End If
			Next
			bindGrid()
		End Sub

		''' <summary>
		''' Applies the pending move, then repaints the buttons.
		''' </summary>
		Private Sub playGame()
			playGameLogic()
			bindGrid()
		End Sub

		Private Sub playGameLogic()

			' The list is cleared first, so the status text is rebuilt on each call; its top line
			' is what the player clicks to restart through lstGameText_SelectedIndexChanged.
			lstGameText.Items.Clear()
			lstGameText.Items.Add("Click here to start a new game")
			' Once gameOver is True the move step is skipped, so clicks after the round ends leave
			' the array unchanged.
			If gameOver = False Then
				If intendedPositionChange = True Then
					movePiece()
					checkGameOver()
				End If
				bindGrid()
			End If

			' Counts claimed cells, 2 for red and 3 for black; unclaimed and 99 cells count for
			' neither player.
			RedScore = 0
			BlackScore = 0
			Dim iteration As Integer = 0
			For iteration = 0 To 80
				If currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 2 Then
					RedScore += 1
				ElseIf currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 3 Then
					BlackScore += 1
				End If
			Next
			lstGameText.Items.Add("Red Player's Score: " & RedScore.ToString())
			lstGameText.Items.Add("Black Player's Score: " & BlackScore.ToString())
			If firstPlayerTurn = True Then
				lstGameText.Items.Add("It is the Red Player's turn.")
			Else
				lstGameText.Items.Add("It is the Black Player's turn.")
			End If

			' When the round is over, the whole list is replaced by the result; equal counts are
			' reported as a tie.
			If gameOver = True Then
				lstGameText.Items.Clear()
				lstGameText.Items.Add("You completed this round.")
				lstGameText.Items.Add("The winner is: ")
				If RedScore > BlackScore Then
					lstGameText.Items.Add("The Red Player")
				ElseIf RedScore < BlackScore Then
					lstGameText.Items.Add("The Black Player")
				Else
					lstGameText.Items.Add("Neither player.  ")
					lstGameText.Items.Add("It was a tie.")
				End If
				lstGameText.Items.Add("")
				lstGameText.Items.Add("Made by Sam Porter, www.porterplay.example")
				lstGameText.Items.Add("")
				lstGameText.Items.Add("Click this sentence to play again.")
			Else

			End If
		End Sub

		''' <summary>
		''' Flips the four orthogonal neighbours of the clicked cell, then claims the cell itself.
		''' </summary>
		Private Sub movePiece()
			Dim iteration As Integer = 0
			For iteration = 0 To 3
				' Angles 0, 1.57, 3.14 and 4.71 give cosine and sine values close to (1,0), (0,1),
				' (-1,0) and (0,-1). The Double arguments are rounded to Integer when passed, so
				' the offsets become exact single steps. For (1,1) the loop visits (2,1), (1,2),
				' (0,1) and (1,0).
				AlternateColor(1 * Math.Cos(iteration / 2 * 3.14) + intendedPosition(0), 1 * Math.Sin(iteration / 2 * 3.14) + intendedPosition(1))
			Next
			' The claim depends on the cell's previous code, not on whose turn it is: 0 becomes 2
			' (R) and 1 becomes 3 (B). The clicked cell is not one of the flipped neighbours, so
			' flipping first does not change its value.
			If currentNumberLayout(intendedPosition(0), intendedPosition(1)) = 0 Then
				currentNumberLayout(intendedPosition(0), intendedPosition(1)) = 2
			ElseIf currentNumberLayout(intendedPosition(0), intendedPosition(1)) = 1 Then
				currentNumberLayout(intendedPosition(0), intendedPosition(1)) = 3
			End If
		End Sub

		''' <summary>
		''' Neighbour offsets can fall outside the board, such as row -1, or row 3 on Easy; the
		''' bounds check drops those cells. Because the maximum bounds never exceed 8, this also
		''' keeps the array index within 0..8.
		''' </summary>
		Private Sub AlternateColor(ByVal firstPosition As Integer, ByVal secondPosition As Integer)
			If firstPosition >= boardGameBounds(0, 0) And _
				   firstPosition <= boardGameBounds(1, 0) And _
				   secondPosition >= boardGameBounds(0, 1) And _
				   secondPosition <= boardGameBounds(1, 1) Then
				' Only unclaimed cells toggle between 0 and 1; claimed 2 and 3 and off-board 99
				' keep their codes, and any other value is reset to 0.
				If currentNumberLayout(firstPosition, secondPosition) = 0 Then
					currentNumberLayout(firstPosition, secondPosition) = 1
				ElseIf currentNumberLayout(firstPosition, secondPosition) = 1 Then
					currentNumberLayout(firstPosition, secondPosition) = 0
				ElseIf currentNumberLayout(firstPosition, secondPosition) = 3 Then
					currentNumberLayout(firstPosition, secondPosition) = 3
				ElseIf currentNumberLayout(firstPosition, secondPosition) = 2 Then
					currentNumberLayout(firstPosition, secondPosition) = 2
				ElseIf currentNumberLayout(firstPosition, secondPosition) = 99 Then
					currentNumberLayout(firstPosition, secondPosition) = 99
				Else
					currentNumberLayout(firstPosition, secondPosition) = 0
				End If
			End If
		End Sub

		''' <summary>
		''' The round ends when the number of claimed cells equals the playable area,
		''' (maxRow+1)*(maxCol+1), which is 9 on Easy and 81 on Very Hard. Cells marked 99 are never
		''' counted, so they cannot end the game early.
		''' </summary>
		Private Sub checkGameOver()
			Dim iteration As Integer = 0
			Dim countNumbers As Integer = 0
			For iteration = 0 To 80
				If currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 2 Or _
				   currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 3 Then
					countNumbers += 1
				End If
			Next
			If countNumbers = (boardGameBounds(1, 0) + 1) * (boardGameBounds(1, 1) + 1) Then
				gameOver = True
			End If
		End Sub

		''' <summary>
		''' Rebuilds the same checkerboard and 99 border as Form1_Load from the current bounds, so a
		''' caller must set boardGameBounds before calling it.
		''' </summary>
		Private Sub resetBoard()
			Dim iteration As Integer = 0
			For iteration = 0 To 80
				If (iteration Mod 2) = 1 Then
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 1
				Else
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 0
				End If
			Next
			For iteration = 0 To 80
				If Math.Floor(iteration / 9) > boardGameBounds(1, 0) Then
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 99
				ElseIf iteration Mod 9 > boardGameBounds(1, 1) Then
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 99
				End If
			Next
			bindGrid()
		End Sub

		''' <summary>
		''' Copies each array value into the matching button's Text, named by a row digit 1-9 and a
		''' column letter A-I, then colours each button according to that text.
		''' </summary>
		Private Sub bindGrid()
			Me.btn1A.Text = currentNumberLayout(0, 0)
			Me.btn1B.Text = currentNumberLayout(0, 1)
			Me.btn1C.Text = currentNumberLayout(0, 2)
			Me.btn1D.Text = currentNumberLayout(0, 3)
			Me.btn1E.Text = currentNumberLayout(0, 4)
			Me.btn1F.Text = currentNumberLayout(0, 5)
			Me.btn1G.Text = currentNumberLayout(0, 6)
			Me.btn1H.Text = currentNumberLayout(0, 7)
			Me.btn1I.Text = currentNumberLayout(0, 8)
			Me.btn2A.Text = currentNumberLayout(1, 0)
			Me.btn2B.Text = currentNumberLayout(1, 1)
			Me.btn2C.Text = currentNumberLayout(1, 2)
			Me.btn2D.Text = currentNumberLayout(1, 3)
			Me.btn2E.Text = currentNumberLayout(1, 4)
			Me.btn2F.Text = currentNumberLayout(1, 5)
			Me.btn2G.Text = currentNumberLayout(1, 6)
			Me.btn2H.Text = currentNumberLayout(1, 7)
			Me.btn2I.Text = currentNumberLayout(1, 8)
			Me.btn3A.Text = currentNumberLayout(2, 0)
			Me.btn3B.Text = currentNumberLayout(2, 1)
			Me.btn3C.Text = currentNumberLayout(2, 2)
			Me.btn3D.Text = currentNumberLayout(2, 3)
			Me.btn3E.Text = currentNumberLayout(2, 4)
			Me.btn3F.Text = currentNumberLayout(2, 5)
			Me.btn3G.Text = currentNumberLayout(2, 6)
			Me.btn3H.Text = currentNumberLayout(2, 7)
			Me.btn3I.Text = currentNumberLayout(2, 8)
			Me.btn4A.Text = currentNumberLayout(3, 0)
			Me.btn4B.Text = currentNumberLayout(3, 1)
			Me.btn4C.Text = currentNumberLayout(3, 2)
			Me.btn4D.Text = currentNumberLayout(3, 3)
			Me.btn4E.Text = currentNumberLayout(3, 4)
			Me.btn4F.Text = currentNumberLayout(3, 5)
			Me.btn4G.Text = currentNumberLayout(3, 6)
			Me.btn4H.Text = currentNumberLayout(3, 7)
			Me.btn4I.Text = currentNumberLayout(3, 8)
			Me.btn5A.Text = currentNumberLayout(4, 0)
			Me.btn5B.Text = currentNumberLayout(4, 1)
			Me.btn5C.Text = currentNumberLayout(4, 2)
			Me.btn5D.Text = currentNumberLayout(4, 3)
			Me.btn5E.Text = currentNumberLayout(4, 4)
			Me.btn5F.Text = currentNumberLayout(4, 5)
			Me.btn5G.Text = currentNumberLayout(4, 6)
			Me.btn5H.Text = currentNumberLayout(4, 7)
			Me.btn5I.Text = currentNumberLayout(4, 8)
			Me.btn6A.Text = currentNumberLayout(5, 0)
			Me.btn6B.Text = currentNumberLayout(5, 1)
			Me.btn6C.Text = currentNumberLayout(5, 2)
			Me.btn6D.Text = currentNumberLayout(5, 3)
			Me.btn6E.Text = currentNumberLayout(5, 4)
			Me.btn6F.Text = currentNumberLayout(5, 5)
			Me.btn6G.Text = currentNumberLayout(5, 6)
			Me.btn6H.Text = currentNumberLayout(5, 7)
			Me.btn6I.Text = currentNumberLayout(5, 8)
			Me.btn7A.Text = currentNumberLayout(6, 0)
			Me.btn7B.Text = currentNumberLayout(6, 1)
			Me.btn7C.Text = currentNumberLayout(6, 2)
			Me.btn7D.Text = currentNumberLayout(6, 3)
			Me.btn7E.Text = currentNumberLayout(6, 4)
			Me.btn7F.Text = currentNumberLayout(6, 5)
			Me.btn7G.Text = currentNumberLayout(6, 6)
			Me.btn7H.Text = currentNumberLayout(6, 7)
			Me.btn7I.Text = currentNumberLayout(6, 8)
			Me.btn8A.Text = currentNumberLayout(7, 0)
			Me.btn8B.Text = currentNumberLayout(7, 1)
			Me.btn8C.Text = currentNumberLayout(7, 2)
			Me.btn8D.Text = currentNumberLayout(7, 3)
			Me.btn8E.Text = currentNumberLayout(7, 4)
			Me.btn8F.Text = currentNumberLayout(7, 5)
			Me.btn8G.Text = currentNumberLayout(7, 6)
			Me.btn8H.Text = currentNumberLayout(7, 7)
			Me.btn8I.Text = currentNumberLayout(7, 8)
			Me.btn9A.Text = currentNumberLayout(8, 0)
			Me.btn9B.Text = currentNumberLayout(8, 1)
			Me.btn9C.Text = currentNumberLayout(8, 2)
			Me.btn9D.Text = currentNumberLayout(8, 3)
			Me.btn9E.Text = currentNumberLayout(8, 4)
			Me.btn9F.Text = currentNumberLayout(8, 5)
			Me.btn9G.Text = currentNumberLayout(8, 6)
			Me.btn9H.Text = currentNumberLayout(8, 7)
			Me.btn9I.Text = currentNumberLayout(8, 8)
			Dim iteration As Integer = 0
			' Re-marks out-of-bounds cells after the texts have been copied, so any change made
			' here shows only on the next repaint.
			For iteration = 0 To 80
				If Math.Floor(iteration / 9) > boardGameBounds(1, 0) Then
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 99
				ElseIf iteration Mod 9 > boardGameBounds(1, 1) Then
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 99
				End If
			Next
			' Finds buttons by their index in BoardBox.Controls, so colouring relies on that
			' collection being ordered row by row to match the named buttons above; button_Click
			' relies on the same order. Unclaimed 0 and 1 cells get matching fore and back
			' colours, which hides their digit, while claimed 2 and 3 cells have their digit
			' replaced by R or B in white.
			For iteration = 0 To 80
				If BoardBox.Controls(iteration).Text = "99" Then
					BoardBox.Controls(iteration).BackColor = System.Drawing.Color.White
					BoardBox.Controls(iteration).ForeColor = System.Drawing.Color.White
				ElseIf BoardBox.Controls(iteration).Text = "1" Then
					BoardBox.Controls(iteration).BackColor = System.Drawing.Color.Red
					BoardBox.Controls(iteration).ForeColor = System.Drawing.Color.Red
				ElseIf BoardBox.Controls(iteration).Text = "0" Then
					BoardBox.Controls(iteration).BackColor = System.Drawing.Color.Black
					BoardBox.Controls(iteration).ForeColor = System.Drawing.Color.Black
				ElseIf BoardBox.Controls(iteration).Text = "2" Then
					BoardBox.Controls(iteration).BackColor = System.Drawing.Color.Red
					BoardBox.Controls(iteration).ForeColor = System.Drawing.Color.White
					BoardBox.Controls(iteration).Text = "R"
				ElseIf BoardBox.Controls(iteration).Text = "3" Then
					BoardBox.Controls(iteration).BackColor = System.Drawing.Color.Black
					BoardBox.Controls(iteration).ForeColor = System.Drawing.Color.White
					BoardBox.Controls(iteration).Text = "B"
				Else
					BoardBox.Controls(iteration).ForeColor = System.Drawing.Color.Black
				End If
			Next
		End Sub


		''' <summary>
		''' Turns the clicked button's index in BoardBox.Controls into (row, column); index 10, for
		''' example, gives (1,1).
		''' </summary>
		Private Sub button_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
		 Handles btn1A.Click, btn1B.Click, btn1C.Click, btn1D.Click, btn1E.Click, btn1F.Click, btn1G.Click, btn1H.Click, btn1I.Click, _
		  btn2A.Click, btn2B.Click, btn2C.Click, btn2D.Click, btn2E.Click, btn2F.Click, btn2G.Click, btn2H.Click, btn2I.Click, _
		  btn3A.Click, btn3B.Click, btn3C.Click, btn3D.Click, btn3E.Click, btn3F.Click, btn3G.Click, btn3H.Click, btn3I.Click, _
		  btn4A.Click, btn4B.Click, btn4C.Click, btn4D.Click, btn4E.Click, btn4F.Click, btn4G.Click, btn4H.Click, btn4I.Click, _
		  btn5A.Click, btn5B.Click, btn5C.Click, btn5D.Click, btn5E.Click, btn5F.Click, btn5G.Click, btn5H.Click, btn5I.Click, _
		  btn6A.Click, btn6B.Click, btn6C.Click, btn6D.Click, btn6E.Click, btn6F.Click, btn6G.Click, btn6H.Click, btn6I.Click, _
		  btn7A.Click, btn7B.Click, btn7C.Click, btn7D.Click, btn7E.Click, btn7F.Click, btn7G.Click, btn7H.Click, btn7I.Click, _
		  btn8A.Click, btn8B.Click, btn8C.Click, btn8D.Click, btn8E.Click, btn8F.Click, btn8G.Click, btn8H.Click, btn8I.Click, _
		  btn9A.Click, btn9B.Click, btn9C.Click, btn9D.Click, btn9E.Click, btn9F.Click, btn9G.Click, btn9H.Click, btn9I.Click

			intendedPosition(0) = Math.Floor(BoardBox.Controls.IndexOf(sender) / 9)
			intendedPosition(1) = BoardBox.Controls.IndexOf(sender) Mod 9
			' Only unclaimed cells, coded 0 or 1, start a move; clicks on claimed or 99 cells are
			' ignored and do not toggle the turn.
			If currentNumberLayout(intendedPosition(0), intendedPosition(1)) = 0 Or _
				currentNumberLayout(intendedPosition(0), intendedPosition(1)) = 1 Then
				intendedPositionChange = True
				alternatePlayers()
				playGame()
			End If
		End Sub

		Private Sub alternatePlayers()
			If firstPlayerTurn = True Then
				firstPlayerTurn = False
			Else
				firstPlayerTurn = True
			End If
		End Sub

		''' <summary>
		''' Shows the board, hides all four difficulty choices and sets the inclusive maximum to 4,
		''' which gives a 5x5 playable area before resetBoard rebuilds the array.
		''' </summary>
		Private Sub btnModerate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnModerate.Click
			BoardBox.Visible = True
			btnEasy.Visible = False
			btnModerate.Visible = False
			btnHard.Visible = False
			btnVeryHard.Visible = False
			ChallengeLevel = 2
			boardGameBounds(0, 0) = 0
			boardGameBounds(0, 1) = 0
			boardGameBounds(1, 0) = 4
			boardGameBounds(1, 1) = 4
			resetBoard()
		End Sub

		''' <summary>
		''' Same steps as the other difficulty handlers, with a maximum of 6, which gives a 7x7
		''' playable area.
		''' </summary>
		Private Sub btnHard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHard.Click
			BoardBox.Visible = True
			btnEasy.Visible = False
			btnModerate.Visible = False
			btnHard.Visible = False
			btnVeryHard.Visible = False
			ChallengeLevel = 3
			boardGameBounds(0, 0) = 0
			boardGameBounds(0, 1) = 0
			boardGameBounds(1, 0) = 6
			boardGameBounds(1, 1) = 6
			resetBoard()
		End Sub

		''' <summary>
		''' Same steps with a maximum of 2, which gives the smallest playable area, 3x3.
		''' </summary>
		Private Sub btnEasy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEasy.Click
			BoardBox.Visible = True
			btnEasy.Visible = False
			btnModerate.Visible = False
			btnHard.Visible = False
			btnVeryHard.Visible = False
			ChallengeLevel = 1
			boardGameBounds(0, 0) = 0
			boardGameBounds(0, 1) = 0
			boardGameBounds(1, 0) = 2
			boardGameBounds(1, 1) = 2
			resetBoard()
		End Sub

		''' <summary>
		''' Any selection change restarts, but only while a board is in play, which is detected by
		''' btnEasy being hidden; afterwards the board is hidden and the difficulty buttons are
		''' shown again.
		''' </summary>
		Private Sub lstGameText_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstGameText.SelectedIndexChanged
			If btnEasy.Visible = False Then
				resetBoard()
				lstGameText.Items.Clear()
				lstGameText.Items.Add("Game Rules:")
				lstGameText.Items.Add("To win, you must have more squares of your color than ")
				lstGameText.Items.Add("your opponent.  If you click on a square, it will become")
				lstGameText.Items.Add("your color.  Each square next to it will alternate from")
				lstGameText.Items.Add("the previous color.  Once a square has been clicked,")
				lstGameText.Items.Add("it can't be changed.")
				lstGameText.Items.Add(" ")
				lstGameText.Items.Add("Made by Sam Porter, www.porterplay.example")
				lstGameText.Items.Add("Last edited: November 25, 2006")
				bindGrid()
				BoardBox.Visible = False
				btnEasy.Visible = True
				btnModerate.Visible = True
				btnHard.Visible = True
				btnVeryHard.Visible = True
				' Clearing gameOver lets the next round accept moves again.
				gameOver = False
				Dim iteration As Integer = 0
				For iteration = 0 To 80
					' Every cell is set to 1, off-board ones included, before bindGrid repaints.
					currentNumberLayout(Math.Floor(iteration / 9), iteration Mod 9) = 1
					BoardBox.Controls(iteration).BackColor = System.Drawing.Color.Red
				Next
				' This repaint shows every button red with its digit hidden, since code 1 gets
				' matching red fore and back colours; the board stays hidden until a difficulty is
				' picked and resetBoard rebuilds it.
				bindGrid()
				' Restores the turn flag so each round starts from the same turn state.
				firstPlayerTurn = True
			End If
		End Sub

		''' <summary>
		''' Same steps with a maximum of 8, so the whole 9x9 array is playable and no cell is marked
		''' 99.
		''' </summary>
		Private Sub btnVeryHard_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVeryHard.Click
			BoardBox.Visible = True
			btnEasy.Visible = False
			btnModerate.Visible = False
			btnHard.Visible = False
			btnVeryHard.Visible = False
			ChallengeLevel = 5
			boardGameBounds(0, 0) = 0
			boardGameBounds(0, 1) = 0
			boardGameBounds(1, 0) = 8
			boardGameBounds(1, 1) = 8
			resetBoard()
		End Sub
	End Class
End Namespace
