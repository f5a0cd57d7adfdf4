Namespace DetailEnvios

    ''' <summary>
    ''' Totals of a checked 606 file. getInfoResumen reads the fields in this order to build the
    ''' summary in the saved file's name, skipping RNC and PERIODO.
    ''' </summary>
    Public Class Detalle606
        Public MONTO_FACTURADO As Double
        Public ITBIS_FACTURADO As Double
        Public ITBIS_RETENIDO As Double
        Public ITBIS_POR_ADELANTAR As Double
        Public ITBIS_LLEVADO_COSTO As Double
        Public MONTO_RETENCION_RENTA As Double
        Public ITBIS_SUJETO_PROPORCION As Double
        Public ITBIS_PERCIBIDO_COMPRAS As Double
        Public ISR_PERCIBIDO_COMPRAS As Double
        Public PERIODO As Integer
        Public RNC As String
    End Class

    ''' <summary>
    ''' Totals of a checked 607 file: the _MAYOR sums of consumer invoices at or above the
    ''' threshold, then the _VF totals. Read in this order by getInfoResumen, which skips RNC.
    ''' </summary>
    Public Class Detalle607
        Public RNC As String
        Public MONTO_FACTURADO_MAYOR As Double
        Public ITBIS_FACTURADO_MAYOR As Double
        Public IMP_SELECTIVO_CONSUMO_MAYOR As Double
        Public OTROS_IMPUESTOS_TASAS_MAYOR As Double
        Public MONTO_PROPINA_LEGAL_MAYOR As Double
        Public MONTO_FACTURADO_VF As Double
        Public ITBIS_FACTURADO_VF As Double
        Public ITBIS_RETENIDO_TERCEROS_VF As Double
        Public RETENCION_RENTA_TERCEROS_VF As Double
        Public ITBIS_PERCIBIDO_VF As Double
        Public ISR_PERCIBIDO_VF As Double
        Public IMP_SELECTIVO_CONSUMO_VF As Double
        Public OTROS_IMPUESTOS_TASAS_VF As Double
        Public MONTO_PROPINA_LEGAL_VF As Double
    End Class

    ''' <summary>
    ''' One detail line of a pipe-delimited 606 file, field by field.
    ''' </summary>
    Public Structure SFormato606
        Public RNC As String
        Public TIPO_IDENTFICACION As String
        Public TIPO_BIENES_SERVICIOS As String
        Public NCF As String
        Public NCF_MODIFICADO As String
        Public FECHA_NCF As String
        Public FECHA_PAGO_STR As String
        Public MONTO_FACTURADO_EN_SERVICIOS As String
        Public MONTO_FACTURADO_BIENES As String
        Public TOTAL_MONTO_FACTURADO As String
        Public ITBIS_FACTURADO As String
        Public ITBIS_RETENIDO As String
        Public PROPORCION_ITBIS As String
        Public ITBIS_LLEVADO_AL_COSTO As String
        Public ITBIS_POR_ADELANTAR As String
        Public ITBIS_PERCIBIDO_COMPRAS As String
        Public TIPO_RETENCION_EN_ISR As String
        Public MONTO_RETENCION_RENTA As String
        Public ISR_PERCIBIDO_EN_COMPRA As String
        Public IMPUESTO_SELECTIVO_AL_CONSUMO As String
        Public OTROS_IMPUESTOS_TASAS As String
        Public MONTO_PROPINA_LEGAL As String
        Public FORMA_DE_PAGO As String
        Public TIPO_COMPROBANTE As Integer
    End Structure

    ''' <summary>
    ''' One detail line of a pipe-delimited 607 file, field by field.
    ''' </summary>
    Public Structure SFormato607
        Public RNC As String
        Public TIPO_IDENTFICACION As String
        Public NCF As String
        Public NCF_MODIFICADO As String
        Public TIPO_INGRESO As String
        Public FECHA_NCF As String
        Public FECHA_RETENCION As String
        Public MONTO_FACTURADO As String
        Public ITBIS_FACTURADO As String
        Public ITBIS_RETENIDO_TERCEROS As String
        Public ITBIS_PERCIBIDO As String
        Public RETENCION_RENTA_TERCEROS As String
        Public ISR_PERCIBIDO As String
        Public IMPUESTO_SELECTIVO_AL_CONSUMO As String
        Public OTROS_IMPUESTOS_TASAS As String
        Public MONTO_PROPINA_LEGAL As String
        Public TIPO_VENTA_EFECTIVO As String
        Public TIPO_VENTA_CHEQUE As String
        Public TIPO_VENTA_CREDITO As String
        Public TIPO_VENTA_TARJETA_DEBITO_CREDITO As String
        Public TIPO_VENTA_BONOS As String
        Public TIPO_VENTA_PERMUTAS As String
        Public TIPO_VENTA_OTRAS_FORMAS_VENTA As String
        Public TIPO_COMPROBANTE As Integer
    End Structure

    ''' <summary>
    ''' One detail line of a pipe-delimited 608 file.
    ''' </summary>
    Public Structure SFormato608
        Public NCF As String
        Public FECHA_NCF As String
        Public TIPO_ANULACION As String
    End Structure

    ''' <summary>
    ''' One detail line of a 656 file.
    ''' </summary>
    Public Structure SFormato656
        Public rnc_cedula_Id As String
        Public Tipo_Id As String
        Public Partida_Arancelaria As String
        Public Forma_Adquisición As String
        Public Declaración_Aduanal As String
        Public Comprobante_Fiscal As String
        Public Fecha As String
        Public TIPO As String
        Public Monto_Adquisición As String
    End Structure

End Namespace
