' Declares commission and slippage settings for stocks, funds, options and futures, each an amount
' paired with an enuCalculationMethod, plus optional maximum, minimum and incremental commissions.
' The settings save to and load from binary streams, can be set from another ICommissions, and
' feed CalculateCommissions, which takes profit data, symbol type, quantity, price and an entry
' flag.
Option Strict Off
Option Explicit On 

Imports System.IO
Public Interface ICommissions

#Region " Properties "

    Property CommissionStocks As Double

    Property CommissionTypeStocks As enuCalculationMethod

    Property CommissionReferenceStocks As enuCommissionReference

    Property MaxCommissionEnabled As Boolean

    ''' <summary>
    ''' MaxCommission has its own MaxCommissionType, and IncrementalCommission its own type and
    ''' Integer limit, but MinCommission has no type property, so the implementation alone decides
    ''' how it is read.
    ''' </summary>
    Property MaxCommission As Double

    Property MaxCommissionType As enuCalculationMethod

    Property MinCommissionEnabled As Boolean

    Property MinCommission As Double

    Property IncrementalCommissionEnabled As Boolean

    Property IncrementalCommission As Double

    Property IncrementalCommissionType As enuCalculationMethod

    Property IncrementalCommissionLimit As Integer

    Property CommissionFunds As Double

    Property CommissionTypeFunds As enuCalculationMethod

    Property CommissionOptions As Double

    Property CommissionTypeOptions As enuCalculationMethod

    Property CommissionFutures As Double

    Property CommissionTypeFutures As enuCalculationMethod

    Property CommissionReferenceFutures As enuCommissionReference

    Property SlippageStocks As Double

    Property SlippageTypeStocks As enuCalculationMethod

    Property SlippageFunds As Double

    Property SlippageTypeFunds As enuCalculationMethod

    Property SlippageOptions As Double

    Property SlippageTypeOptions As enuCalculationMethod

    Property SlippageFutures As Double

    Property SlippageTypeFutures As enuCalculationMethod

#End Region 'Properties

#Region " Methods "

    ''' <summary>
    ''' As with IAccount, FromBinary must read back in ToBinary's order, since BinaryWriter stores
    ''' no field names.
    ''' </summary>
    Sub ToBinary(oWriter As BinaryWriter)

    Sub FromBinary(oReader As BinaryReader)

    Sub SetCommissions(oCommissions As ICommissions)

#End Region 'Methods

#Region " Methods "

    Function CalculateCommissions(oProfitData As IProfitData, nSymbolType As enuSymbolType, dQuantity As Double, dPrice As Double, bEntry As Boolean) As Double

#End Region 'Methods

End Interface
