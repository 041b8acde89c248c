''' <summary>
''' Groups four Double results, one each for fitness, PPT, HR and EC.
''' </summary>
Public Class CDeleteEffect
    Public dFitness As Double
    Public dPPT As Double
    Public dHR As Double
    Public dEC As Double

End Class
