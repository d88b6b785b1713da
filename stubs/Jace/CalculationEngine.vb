' Stand-in for the Jace library's CalculationEngine, which is not in the repository. It hands the
' formula on to the CodingSeb.ExpressionEvaluator package, reading numbers in the culture given and
' treating every number as a Double, so "3/2" gives 1.5. A formula it can't read throws.
Imports System.Globalization
Imports CodingSeb.ExpressionEvaluator

Namespace Jace

    Public Class CalculationEngine

        Private ReadOnly _Evaluator As ExpressionEvaluator

        Public Sub New(ByVal cultureInfo As CultureInfo)
            _Evaluator = New ExpressionEvaluator() With {
                .CultureInfoForNumberParsing = cultureInfo,
                .OptionForceIntegerNumbersEvaluationsAsDoubleByDefault = True
            }
        End Sub

        Public Function Calculate(ByVal formulaText As String) As Double
            Return Convert.ToDouble(_Evaluator.Evaluate(formulaText), CultureInfo.InvariantCulture)
        End Function

    End Class

End Namespace
