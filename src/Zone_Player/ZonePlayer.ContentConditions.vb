' Decides whether a conditional playlist entry applies by finding the nearest music item and
' testing one of that item's text fields against the condition stored on the entry.
' EvaluateContent reads ConditionPrevious, ConditionOperator, ConditionColumn and ConditionArgs
' from the entry at the given position. It then searches the shared _playlist forward or backward,
' starting at that same position, for the first entry whose fk_message_categories_id is
' Guid.Empty, and compares the chosen field of the entry it finds. It writes a default direction
' onto the entry when none is set and logs its progress through _logger. It returns False when
' there is no operator, no music item, an empty field or an unknown operator code, and True for an
' unrecognised column name.
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win
Imports Un4seen.Bass
Imports Infragistics.Win.UltraWinGrid
Imports BackgroundMusicSystem.BMSData
Imports System.Drawing
Imports System.ComponentModel
Imports Dapper
Imports NLog
Imports System.Data.SqlClient
Imports CronExpressionDescriptor

Namespace Zone_Player


    Partial Public Class ZonePlayer
        Inherits System.Windows.Forms.UserControl

#Region "Private Methods"

        ''' <summary>
        ''' Evaluates content based on the conditions presented at the playlist level in column ConditionColumn. Returns True if the condition validates, false otherwise
        ''' </summary>
        ''' <param name="position">Element number in playlist that needs to be evaluated for its content.</param>
        ''' <returns>true if the condition is met, false otherwise</returns>
        Private Function EvaluateContent(ByVal position As Integer) As Boolean
            '0 - equal, 1 - not equal, 4 - contains
            'To evaluate previous and next entries by find the music item content that needs to be evaluated
            'If previous = true then
            '   Look backwards from "position" until you find the first item with fk_message_categories_id = guid.empty
            '   Set position_to_be_evaluated = position found
            '   Else
            '   Look forwards from "position" until you find the first item with fk_message_categories_id = guid.empty
            '   Set position_to_be_evaluated = position found
            'end if
            _logger.Debug("Evaluating content in position {0}", position)
            ' If the search finds no entry with an empty category id, new_pos stays -1 and the
            ' entry does not apply. Example: in a five-entry playlist, searching forward from
            ' position 2 where entries 2 to 4 are all messages, there is no music item to test.
            Dim new_pos As Integer = -1
            ' ConditionPrevious can be Nothing, so it is given a value before the direction test
            ' below. Otherwise neither the False branch nor the True branch would run, new_pos
            ' would stay -1 and the entry would be rejected.
            If _playlist.Item(position).ConditionPrevious Is Nothing Then
                'By default the search will take place looking forward in the playlist
                _playlist.Item(position).ConditionPrevious = False
            End If
            ' This check comes before the search, so an entry without an operator is rejected
            ' without scanning the playlist and without logging a music item position.
            If _playlist.Item(position).ConditionOperator Is Nothing Then
                'Without an operator there is no condition to evaluate
                Return False
            Else
                ' After the default above, ConditionPrevious is either False or True, so exactly
                ' one of the two searches runs. False scans toward the end of the playlist and
                ' True scans toward the start.
                If _playlist.Item(position).ConditionPrevious = False Then
                    'This will find the element to be evaluated in the playlist based on track category
                    For myCounter As Integer = position To _playlist.Count - 1
                        ' The scan includes position itself. If the conditioned entry already has
                        ' an empty category id, it is compared against its own fields. Example: at
                        ' position 3 with an empty category, new_pos becomes 3 at once.
                        If _playlist.Item(myCounter).fk_message_categories_id.Equals(Guid.Empty) Then
                            _logger.Debug("The next music item to evaluate against is in position {0}", myCounter)
                            ' The first match is the nearest one in the chosen direction. Later
                            ' music items are never considered, because the loop ends right after
                            ' this assignment.
                            new_pos = myCounter
                            Exit For
                        End If
                    Next
                ElseIf _playlist.Item(position).ConditionPrevious = True Then
                    'This will find the element to be evaluated in the playlist based on track category
                    For myCounter As Integer = position To 0 Step -1
                        ' Example of the backward scan from position 4: entries 4 and 3 carry a
                        ' category id and entry 2 has Guid.Empty, so new_pos becomes 2 and entries
                        ' 1 and 0 are not checked.
                        If _playlist.Item(myCounter).fk_message_categories_id.Equals(Guid.Empty) Then
                            _logger.Debug("The previous music item to evaluate against is in position {0}", myCounter)
                            new_pos = myCounter
                            ' Leaving here keeps the closest earlier music item rather than the
                            ' one nearest the start of the playlist.
                            Exit For
                        End If
                    Next
                End If
                ' Below this point new_pos is a valid index. From here on the condition comes from
                ' the entry at position and the data from the entry at new_pos.
                If new_pos = -1 Then Return False

                'Each case of these below will evaluate the content against all conditions for a field
                'For further details about these conditions see fncGetMusicList() from inside the DB
                _logger.Debug(String.Format("Conditional operator is {0} on field {1}", _playlist.Item(position).ConditionOperator, _playlist.Item(position).ConditionColumn.Trim))
                ' Trim removes surrounding whitespace, so a column stored as "Title " with a
                ' trailing space still reaches the Title case instead of falling to Case Else.
                Select Case _playlist.Item(position).ConditionColumn.Trim
                    ' Each text-field case follows the same order: reject an empty field, then
                    ' pick the comparison by operator code. As a result, the emptiness check wins
                    ' even for not-equal.
                    Case "Title" 'Title
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).Title) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            ' String.Equals is ordinal and case-sensitive. Example: Title "Love
                            ' Song" with ConditionArgs "Love Song" returns True, but with "love
                            ' song" it returns False.
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).Title.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                ' When ConditionArgs is Nothing, Equals returns False, so the
                                ' negation makes not-equal apply. Example: Title "Love Song" and a
                                ' Nothing argument gives True.
                                If Not _playlist.Item(new_pos).Title.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                ' Contains is ordinal and case-sensitive. Title "Love Song" with
                                ' ConditionArgs "Song" applies, but with "song" it does not. An
                                ' empty ConditionArgs is contained in every string, so it applies;
                                ' a Nothing ConditionArgs does not apply.
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).Title.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                ' Operator codes other than 0, 1 and 4, such as 2 or 3, reach this
                                ' branch and never apply to a title.
                                Return False
                            End If
                        End If
                    ' The case label contains a space while the property is Artist1, so the stored
                    ' column name must include the space to select this branch.
                    Case "Artist 1" 'Artist1
                        'The condition should be ignored if the field data is null 
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).Artist1) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            ' Example: Artist1 "Adele" with ConditionArgs "Adele" returns True.
                            ' With ConditionArgs "ADELE" it returns False, because the comparison
                            ' keeps case.
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).Artist1.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                ' The not-equal test needs a non-empty artist. An entry with no
                                ' first artist was already rejected above, even though an empty
                                ' name differs from any argument.
                                If Not _playlist.Item(new_pos).Artist1.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                ' AndAlso evaluates the Nothing check first, so Contains is never
                                ' called with a Nothing argument. A missing argument simply makes
                                ' the contains test fail.
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).Artist1.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' Example: Artist2 is empty, the operator is 1 and ConditionArgs is "X". The
                    ' emptiness check returns False before the not-equal test runs, so the entry
                    ' does not apply.
                    Case "Artist 2" 'Artist2
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).Artist2) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            ' Equality on the second artist compares the whole stored string. A
                            ' partial name such as "Ade" matches only under operator 4.
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).Artist2.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                If Not _playlist.Item(new_pos).Artist2.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                ' Example: Artist2 "The Band" with ConditionArgs "Band" returns
                                ' True under operator 4, while "band" returns False.
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).Artist2.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                ' An unsupported operator code on this field gives the same False
                                ' result as a failed comparison.
                                Return False
                            End If
                        End If
                    ' The third artist column uses the same spaced label and the same three
                    ' comparisons as the first two artist columns.
                    Case "Artist 3" 'Artist3
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).Artist3) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            ' Equality here is ordinal. Example: Artist3 "Feat. A" and
                            ' ConditionArgs "Feat. A" returns True, while "feat. a" returns False.
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).Artist3.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                If Not _playlist.Item(new_pos).Artist3.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                ' The Nothing guard keeps the contains branch from raising an
                                ' exception, and the result is False whenever no argument is
                                ' stored.
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).Artist3.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' The user-defined columns, UserDef1 to UserDef10, repeat the artist pattern.
                    ' Their labels have no space and must match the stored column name after
                    ' trimming.
                    Case "UserDef1" 'User Defined 1
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).UserDef1) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                ' Example: UserDef1 "Jazz" with ConditionArgs "Jazz" returns True,
                                ' but the two differ if either has extra whitespace, because only
                                ' the column name is trimmed.
                                If _playlist.Item(new_pos).UserDef1.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                ' Not-equal applies to any non-empty value that differs from the
                                ' argument by even one character, including a difference in case.
                                If Not _playlist.Item(new_pos).UserDef1.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).UserDef1.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' An empty UserDef2 on the found music item rejects the entry for every
                    ' operator code.
                    Case "UserDef2" 'User Defined 2
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).UserDef2) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).UserDef2.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                ' Example: UserDef2 "Pop" with ConditionArgs "Rock" returns True,
                                ' and with ConditionArgs "Pop" it returns False.
                                If Not _playlist.Item(new_pos).UserDef2.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                ' Example: UserDef2 "Pop Rock" with ConditionArgs "Rock" returns
                                ' True under operator 4.
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).UserDef2.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' UserDef3 follows the same order of checks, so a missing value on the music
                    ' item ends the evaluation before the operator is read.
                    Case "UserDef3" 'User Defined 3
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).UserDef3) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).UserDef3.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                ' A Nothing ConditionArgs makes not-equal return True here too,
                                ' because Equals(Nothing) returns False for a non-empty field.
                                If Not _playlist.Item(new_pos).UserDef3.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                ' An empty ConditionArgs is contained in any non-empty value, so
                                ' operator 4 with an empty argument applies to every music item
                                ' that has UserDef3 set.
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).UserDef3.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' UserDef4 reuses the pattern unchanged: field from new_pos, operator and
                    ' argument from position.
                    Case "UserDef4" 'User Defined 4
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).UserDef4) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).UserDef4.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                ' Example: UserDef4 "A" with ConditionArgs "a" returns True for
                                ' not-equal, because case counts.
                                If Not _playlist.Item(new_pos).UserDef4.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).UserDef4.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' An empty UserDef5 returns False here, before the operator code is read.
                    Case "UserDef5" 'User Defined 5
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).UserDef5) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            ' Equality needs an exact ordinal match, and a Nothing argument never
                            ' equals a non-empty field.
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).UserDef5.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                If Not _playlist.Item(new_pos).UserDef5.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).UserDef5.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' UserDef6 is checked the same way as UserDef5, with the nearest music item
                    ' supplying the value.
                    Case "UserDef6" 'User Defined 6
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).UserDef6) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).UserDef6.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                If Not _playlist.Item(new_pos).UserDef6.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                ' Example: UserDef6 "Summer Hits" with ConditionArgs "Hits"
                                ' returns True, and with ConditionArgs Nothing the guard makes it
                                ' False.
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).UserDef6.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' UserDef7 differs from the other columns only in its contains branch, which
                    ' handles a missing argument with an exception handler instead of a Nothing
                    ' check.
                    Case "UserDef7" 'User Defined 7
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).UserDef7) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).UserDef7.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                If Not _playlist.Item(new_pos).UserDef7.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                ' String.Contains raises ArgumentNullException when ConditionArgs
                                ' is Nothing. The handler logs that exception and lets control
                                ' reach the False return below.
                                Try
                                    If _playlist.Item(new_pos).UserDef7.Contains(_playlist.Item(position).ConditionArgs) Then
                                        Return True
                                    Else
                                        Return False
                                    End If
                                Catch ex As ArgumentNullException
                                    _logger.Error(ex)
                                End Try
                                ' Reached only after the caught exception, so a Nothing argument
                                ' gives False, as the guarded branches do, but also writes an
                                ' error log entry.
                                Return False
                            Else
                                Return False
                            End If
                        End If
                    ' UserDef8 returns to the guarded contains form used by the columns before
                    ' UserDef7.
                    Case "UserDef8" 'User Defined 8
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).UserDef8) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).UserDef8.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                If Not _playlist.Item(new_pos).UserDef8.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                ' Example: UserDef8 "Live" with ConditionArgs "Liv" returns True,
                                ' but a Nothing ConditionArgs returns False without logging.
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).UserDef8.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' UserDef9 behaves like the other user-defined columns, including the
                    ' emptiness check before any operator is read.
                    Case "UserDef9" 'User Defined 9
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).UserDef9) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).UserDef9.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                ' Example: UserDef9 "1" with ConditionArgs "01" returns True for
                                ' not-equal, because the values are compared as text, not numbers.
                                If Not _playlist.Item(new_pos).UserDef9.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).UserDef9.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' UserDef10 is the last text column handled. Names such as "UserDef11" fall to
                    ' Case Else.
                    Case "UserDef10" 'User Defined 10
                        'The condition should be ignored if the field data is null
                        If String.IsNullOrEmpty(_playlist.Item(new_pos).UserDef10) Then
                            'The condition should be ignored.
                            Return False
                        Else
                            If _playlist.Item(position).ConditionOperator = 0 Then
                                If _playlist.Item(new_pos).UserDef10.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 1 Then
                                If Not _playlist.Item(new_pos).UserDef10.Equals(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            ElseIf _playlist.Item(position).ConditionOperator = 4 Then
                                ' The guard and the contains test run in this order, so an
                                ' argument of Nothing gives False instead of an exception.
                                If _playlist.Item(position).ConditionArgs IsNot Nothing AndAlso _playlist.Item(new_pos).UserDef10.Contains(_playlist.Item(position).ConditionArgs) Then
                                    Return True
                                Else
                                    Return False
                                End If
                            Else
                                Return False
                            End If
                        End If
                    ' A condition on Year or Priority never applies, whatever operator and
                    ' argument are stored, once a music item has been found.
                    Case "Year", "Priority" 'Year, Priority
                        Return False
                    Case Else
                        ' Any other column name, such as "Genre" or one that is empty after
                        ' trimming, returns True. The entry then applies without any field being
                        ' compared, as long as an operator exists and a music item was found.
                        Return True
                End Select
            End If
        End Function

#End Region

    End Class
End Namespace
