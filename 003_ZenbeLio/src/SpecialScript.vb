''' <summary>
''' Renders codes from the special script set, and only outside the buffering states. In state -1,
''' KHA_NYO_AM expands into five characters: KHA, COEUNG, NYO, SRAK_U and NIKAHIT. GIVE expands into
''' QOO1, COEUNG and YO, and ILLEGAL_LYY into RYY. Any other code writes nothing yet still advances
''' by one. In every other state it returns index unchanged and touches neither buffer nor
''' currentState.
''' </summary>
Public Class SpecialScript
    Inherits KhmerScript

    Public Sub New(ByVal code As Integer)
        MyBase.New(code)
    End Sub

    Public Overrides Function render(ByRef coreBuffer() As KhmerScript, _
                                                ByRef vowelBuffer() As KhmerScript, _
                                                ByRef output As String, _
                                                ByRef currentState As Integer, _
                                                ByVal index As Int64, _
                                                ByVal terminatorGraph(,) As Boolean) As Int64

        Try

            If currentState = -1 Then
                Select Case MyBase.khmerUnicode

                    Case SpecialScriptSet.KHA_NYO_AM
                        output &= ChrW(ConsonantSet.KHA)
                        output &= ChrW(VariousSignSet.COEUNG)
                        output &= ChrW(ConsonantSet.NYO)
                        output &= ChrW(DependentVowelSignSet.SRAK_U)
                        output &= ChrW(VariousSignSet.NIKAHIT)

                    Case SpecialScriptSet.GIVE
                        output &= ChrW(IndependentVowelSet.QOO1)
                        output &= ChrW(VariousSignSet.COEUNG)
                        output &= ChrW(ConsonantSet.YO)

                    Case SpecialScriptSet.ILLEGAL_LYY
                        output &= ChrW(IndependentVowelSet.RYY)

                End Select

                Return index + 1

            End If

            Return index

        Catch ex As Exception
            Throw New Exception(ex.Message)
        End Try

    End Function

End Class
