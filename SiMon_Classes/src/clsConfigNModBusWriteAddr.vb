''' <summary>
''' Extends the inherited Modbus item configuration with one extra integer, Cyclesinterval.
''' </summary>
Public Class clsConfigNModBusWriteAddr
    Inherits clsConfigNModbusItem

    Public Property Cyclesinterval As Int32


End Class
