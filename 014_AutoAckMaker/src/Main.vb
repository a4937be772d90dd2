' Builds an acknowledgment file for DEX/UCS transaction sets. Main opens input (first argument or
' standard input), output (second argument or standard output) and an optional appended log (third
' argument). CreateReponse then writes a DXS header, one 895 set for each input set with G82, LS
' and G85 segments, and a DXE trailer. The exit code is 0 only when at least one set was
' acknowledged.
Imports System.Text.RegularExpressions
Imports StoreDEX
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Windows.Forms
Public Module Main
	Private InFile As IO.StreamReader
	Private OutFile As IO.StreamWriter
	Private LogFile As IO.StreamWriter
	Public Enum ErrorModes As UInt32
		SYSTEM_DEFAULT = &H0
		SEM_FAILCRITICALERRORS = &H1
		SEM_NOALIGNMENTFAULTEXCEPT = &H4
		SEM_NOGPFAULTERRORBOX = &H2
		SEM_NOOPENFILEERRORBOX = &H8000
	End Enum
	Public Declare Function SetErrorMode Lib "kernel32" (ByVal uMode As ErrorModes) As ErrorModes

	<STAThread()> _
	Public Function Main(ByVal args() As String) As Integer
		Try
			' Asks Windows not to show critical-error dialogs, so an unattended run does not
			' stall; a failure here is ignored.
			SetErrorMode(ErrorModes.SEM_FAILCRITICALERRORS)
		Catch ex As Exception
		End Try
		Try
			Application.EnableVisualStyles()
		Catch ex As Exception
		End Try
		Try
			' A missing argument raises IndexOutOfRangeException and falls back to the console
			' stream; any other failure to open returns exit code 1.
			InFile = New IO.StreamReader(args(0))
		Catch ex As IndexOutOfRangeException
			InFile = New IO.StreamReader(Console.OpenStandardInput)
		Catch ex As Exception
			Return 1
		End Try
		Try
			OutFile = New IO.StreamWriter(args(1))
		Catch ex As IndexOutOfRangeException
			OutFile = New IO.StreamWriter(Console.OpenStandardOutput)
		Catch ex As Exception
			Return 1
		End Try
		Try
			' The log opens in append mode; if it is absent or cannot be opened, WriteLog skips
			' logging.
			LogFile = New IO.StreamWriter(args(2), True)
		Catch ex As Exception
			LogFile = Nothing
		End Try
		Try
			If CreateReponse() Then
				WriteLog("AckMaker Finished")
				Return 0
			Else
				WriteLog("AckMaker Failed")
				Return 1
			End If
		Finally
			Try
				LogFile.Close()
			Catch ex As Exception
			End Try
			Try
				OutFile.Close()
			Catch ex As Exception
			End Try
			Try
				InFile.Close()
			Catch ex As Exception
			End Try
		End Try

	End Function
	Private Sub WriteLog(ByVal s As String)
		If Not LogFile Is Nothing Then
			Log.Write(LogFile, "AutoAckMaker", "M"c, s, False)
			LogFile.Flush()
		End If
	End Sub
	Private Function CreateReponse() As Boolean
		Dim Data As String = InFile.ReadToEnd
		Dim STMatch As Match
		Dim Buisness As String = String.Empty
		Dim Control As String = String.Empty
		Dim Code As String
		Dim Parts() As String
		Dim ContainsData As Boolean
		InFile.Close()
		OutFile.Write("DXS*")
		DexSettings.Load()
		OutFile.Write(DexSettings.Value.CommID)
		OutFile.Write("*DX*004010UCS*")
		OutFile.WriteLine(0)
		Dim STCount As Integer
		' Non-greedy with Singleline, so each match runs from ST across lines to the first CRLF
		' followed by SE, giving one transaction set per match.
		STMatch = Regex.Match(Data, "ST.*?\r\nSE", RegexOptions.Compiled Or RegexOptions.Singleline)
		Do While STMatch.Success
			' For example, G82*C*12345 gives Buisness C and Control 12345, and the second field
			' must be one character. ContainsData resets here, so an LS from an earlier set does
			' not carry over.
			Dim Match As Match = Regex.Match(STMatch.ToString, "^G82\*[^\*]\*[^\*]*", RegexOptions.Multiline)
			If Match.Success Then
				Parts = Match.ToString.Split("*"c)
				Buisness = Parts(1)
				Control = Parts(2)
				ContainsData = False
			End If
			Match = Nothing
			Match = Regex.Match(STMatch.ToString, "^LS\*", RegexOptions.Multiline)
			If Match.Success Then
				ContainsData = True
				' STCount counts the acknowledged sets and also forms the reply's ST and SE
				' control suffix.
				STCount += 1
			End If
			Match = Nothing
			Match = Regex.Match(STMatch.ToString, "^G85\*[^\*\r\n]*", RegexOptions.Multiline)
			If Match.Success Then
				If ContainsData Then
					Parts = Match.ToString.Split("*"c)
					Dim s As New System.Text.StringBuilder("ST*895*000")
					s.Append(STCount)
					s.Append(vbCrLf)
					s.Append("G87*R*")
					s.Append(Buisness)
					s.Append("*")
					s.Append(Control)
					s.Append("*")
					s.Append(Parts(1))
					s.Append("*")
					s.Append(1)
					s.Append(vbCrLf)
					Code = SecretCode(s.ToString)
					s.Append("G86*")
					s.Append(Code)
					s.Append(vbCrLf)
					' The check value covers every line built so far, including G86, as four
					' uppercase hex digits.
					Code = CRC.Cal(s.ToString).ToString("X4")
					s.Append("G85*")
					s.Append(Code)
					s.Append(vbCrLf)
					s.Append("SE*5*000")
					s.Append(STCount)
					OutFile.WriteLine(s.ToString)
					WriteLog(String.Format("Invoice {0} Acknowledged", Control))
				End If
			End If
			Match = Nothing
			STMatch = STMatch.NextMatch
		Loop
		' With no acknowledged set, no DXE trailer is written and the run reports failure.
		If STCount <= 0 Then
			OutFile.Close()
			Return False
		End If
		OutFile.Write("DXE*")
		OutFile.Write(0)
		OutFile.Write("*")
		OutFile.WriteLine(STCount)
		OutFile.Close()
		Return True
	End Function
	Public Function SecretCode(ByVal data As String) As String
		Return CRC.GenerateSignature(data, &H1234)
	End Function


End Module
