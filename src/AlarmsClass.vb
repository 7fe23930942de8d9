Public Class AlarmsClass

    ''' <summary>
    ''' The alarm settings of one sample rate option, indexed by sensor address 1 to 6.
    ''' </summary>
    Public Class LsbValuesArray
        Public frequencyLow(6) As UInt32
        Public frequencyHigh(6) As UInt32
        Public X1(6) As UInt32
        Public X2(6) As UInt32
        Public Y1(6) As UInt32
        Public Y2(6) As UInt32
    End Class

End Class
