''' <summary>
''' Splits one line of delimited text into fields by first rewriting it so that every field
''' separator is a tab, then splitting on tabs. The separator style is guessed from the line's
''' content together with the decimal separator, since a comma decimal rules out bare commas as
''' separators. Read settles the style and the field buffer on its first call and reuses both for
''' every later line. It returns a segment over that shared buffer.
''' </summary>
Public NotInheritable Class DelimitedTextParser

#Region " Fields "

    Private _DecimalSeparator As String = Nothing

    ''' <summary>
    ''' -1 sets no minimum; Read sizes its buffer to the larger of this and the column count of the
    ''' first line.
    ''' </summary>
    Private _ExpectedColumnCount As Integer = -1

#End Region

#Region " Properties "

    '- DecimalSeparator --------------------------------------------------------------

    Private ReadOnly Property DecimalSeparator() As String
        Get
            Return _DecimalSeparator
        End Get
    End Property

    '- ExpectedColumnCount -----------------------------------------------------------

    Private ReadOnly Property ExpectedColumnCount() As Integer
        Get
            Return _ExpectedColumnCount
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(ByVal aDecimal As String)

        MyBase.New()

        _DecimalSeparator = aDecimal

    End Sub

    Public Sub New(ByVal aDecimal As String, ByVal aExpectedColumnCount As Integer)

        MyBase.New()

        _DecimalSeparator = aDecimal
        _ExpectedColumnCount = aExpectedColumnCount

    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' With decimal ",", a tab means NoReplace. Otherwise quotes around "," give
    ''' ReplaceCommasRemoveQuotes, other quotes give RemoveQuotes, and spaces give ReplaceSpaces.
    ''' With decimal "." and a tab, quotes give RemoveQuotes. With "." and no tab, the checks run in
    ''' order: quoted "," gives ReplaceCommasRemoveQuotes, quotes with spaces give
    ''' ReplaceSpacesRemoveQuotes, other quotes give RemoveQuotes, bare commas give RelaceCommas and
    ''' bare spaces give ReplaceSpaces. Any other decimal string gives NoReplace.
    ''' </summary>
    Private Shared Function DetermineStrategy(ByVal aText As String, ByVal aDecimal As String) As ReplaceStrategy

        Dim loStrategy As ReplaceStrategy = ReplaceStrategy.NoReplace
        Dim lsText As String = aText.Trim()

        ' analyze profile data
        If aDecimal = "," Then

            If Not lsText.Contains(ControlChars.Tab) Then

                If lsText.Contains(""""c) Then

                    ' Example: "1,5","2,0" with decimal "," has "," between quotes, so it becomes
                    ' 1,5 and 2,0 separated by a tab.
                    If lsText.Contains(""",""") Then

                        loStrategy = ReplaceStrategy.ReplaceCommasRemoveQuotes

                    Else

                        loStrategy = ReplaceStrategy.RemoveQuotes

                    End If

                ElseIf lsText.Contains(" ") Then

                    loStrategy = ReplaceStrategy.ReplaceSpaces

                End If

            End If

        ElseIf aDecimal = "." Then

            If lsText.Contains(ControlChars.Tab) Then

                If lsText.Contains(""""c) Then

                    loStrategy = ReplaceStrategy.RemoveQuotes

                End If

            Else

                If lsText.Contains(""""c) Then

                    If lsText.Contains(""",""") Then

                        loStrategy = ReplaceStrategy.ReplaceCommasRemoveQuotes

                    ElseIf lsText.Contains(" ") Then

                        loStrategy = ReplaceStrategy.ReplaceSpacesRemoveQuotes

                    Else

                        loStrategy = ReplaceStrategy.RemoveQuotes

                    End If

                ElseIf lsText.Contains(",") Then

                    ' Example: 1.5,2.5,3 with decimal "." becomes three tab-separated fields.
                    loStrategy = ReplaceStrategy.RelaceCommas

                ElseIf lsText.Contains(" ") Then

                    loStrategy = ReplaceStrategy.ReplaceSpaces

                End If

            End If

        End If

        Return loStrategy

    End Function

    ''' <summary>
    ''' Rewrites the trimmed line the way Read does and counts the tab-separated parts. A line with
    ''' no separator, or an empty line, counts as 1.
    ''' </summary>
    Public Shared Function CountColumns(ByVal aText As String, ByVal aDecimal As String) As Integer

        Dim lsText As String = aText.Trim()

        Select Case DetermineStrategy(aText, aDecimal)

            Case ReplaceStrategy.ReplaceCommasRemoveQuotes
                lsText = lsText _
                    .Replace(""",""", ControlChars.Tab) _
                    .Replace(""""c, "")

            Case ReplaceStrategy.RemoveQuotes
                lsText = lsText _
                    .Replace(""""c, "")

            Case ReplaceStrategy.RelaceCommas
                lsText = lsText _
                    .Replace(",", ControlChars.Tab)

            Case ReplaceStrategy.ReplaceSpaces
                ' Runs of spaces collapse to one tab, so "1  2   3" counts as 3.
                lsText = Text.RegularExpressions.Regex.Replace(lsText, " +", ControlChars.Tab)

            Case ReplaceStrategy.ReplaceSpacesRemoveQuotes
                lsText = Text.RegularExpressions.Regex.Replace(lsText, " +", ControlChars.Tab) _
                    .Replace(""""c, "")

            Case ReplaceStrategy.NoReplace

        End Select

        Return lsText.Split(New Char() {ControlChars.Tab}).Length

    End Function

    ''' <summary>
    ''' The returned segment shares Values, so the next call overwrites its fields; a caller that
    ''' needs them later must copy them first.
    ''' </summary>
    Public Function Read(ByVal aText As String) As IReadOnlyList(Of String)
        
        Dim liCount As Integer    
        Dim lsText As String = ""
        
        ' static members
        Static Values() As String
        Static Splitter As LORDATIX.StringSplitter
        Static Strategy As ReplaceStrategy

        ' Undefined is the enum's 0 value, which the Static holds before the first call, so this
        ' block runs only once.
        If Strategy = ReplaceStrategy.Undefined Then

            Strategy = DetermineStrategy(aText, DecimalSeparator)

            Dim liColumnCount As Integer = CountColumns(aText, DecimalSeparator)
            ' Example: a first line of 3 columns with ExpectedColumnCount 5 gives Values 5 slots;
            ' with the default -1 it gives 3.
            liColumnCount = Math.Max(liColumnCount, ExpectedColumnCount)

            ReDim Values(0 To liColumnCount - 1)
            Splitter = New LORDATIX.StringSplitter(Values, ControlChars.Tab)

        End If
        
        ' assign return values according to strategy
        Select Case Strategy
        
            Case ReplaceStrategy.NoReplace
                ' Tabs are already the separators here, so the line is split as given.
                lsText = aText
                
            Case ReplaceStrategy.ReplaceCommasRemoveQuotes
                lsText = aText.Replace(""",""", ControlChars.Tab) _
                    .Replace(""""c, "")
                    
            Case ReplaceStrategy.RemoveQuotes
                lsText = aText.Replace(""""c, "")

            Case ReplaceStrategy.RelaceCommas
                lsText = aText.Replace(",", ControlChars.Tab)

            Case ReplaceStrategy.ReplaceSpaces
                ' Only the space strategies trim, because leading or trailing spaces would
                ' otherwise become empty first or last fields.
                lsText = Text.RegularExpressions.Regex.Replace(aText.Trim(), " +", ControlChars.Tab)

            Case ReplaceStrategy.ReplaceSpacesRemoveQuotes
                lsText = Text.RegularExpressions.Regex.Replace(aText.Trim(), " +", ControlChars.Tab) _
                    .Replace(""""c, "")

        End Select
        
        ' split it up
        liCount = Splitter.Split(lsText)
        
        ' combine return values
        Return New ArraySegment(Of String)(Values, 0, liCount)
        
    End Function

#End Region

    ''' <summary>
    ''' Undefined must stay 0 so Read can detect its first call.
    ''' </summary>
    Private Enum ReplaceStrategy As Integer

        Undefined = 0
        NoReplace = 1
        ReplaceCommasRemoveQuotes = 2
        RemoveQuotes = 3
        RelaceCommas = 4
        ReplaceSpaces = 5
        ReplaceSpacesRemoveQuotes = 6

    End Enum

End Class
