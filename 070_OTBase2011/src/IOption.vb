Option Explicit On 
Option Strict On
''' <summary>
''' A stock option.
''' </summary>
Public Interface IOption : Inherits IComparable

   ''' <summary>
   ''' Clone an option contract with its properties.
   ''' </summary>
   ''' <returns>A new option contract.</returns>
   ''' <remarks>
   ''' Note that the clone will have the same <see cref="Symbol"/> as this instance, but will not share <see cref="Symbol"/> 
   ''' with this instance, meaning changing one will not change the other.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Function Clone() As IOption

   ''' <summary>
   ''' Copy the properties of this class to another option contract.
   ''' </summary>
   ''' <param name="oSource">The instance to copy from.</param>
   ''' <remarks>
   ''' Note that this will include <see cref="Symbol"/>, meaning that after the copy, the two instances will
   ''' share the same symbol.
   ''' </remarks>
   ''' <history>
   ''' </history>
   Sub CopyProperties(ByVal oSource As IOption)

   ''' <summary>
   ''' Serialize to binary object.
   ''' </summary>
   ''' <param name="oWriter">The binary output.</param>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Sub ToBinary(ByVal oWriter As System.IO.BinaryWriter)

   ''' <summary>
   ''' Set from binary object.
   ''' </summary>
   ''' <param name="oReader">The Binary input.</param>
   ''' <remarks>
   ''' </remarks>
   ''' <history>
   ''' </history>
   Sub FromBinary(ByVal oReader As System.IO.BinaryReader)

   ''' <summary>
   ''' Get or set the symbol.
   ''' </summary>
   ''' <remarks>
   ''' Note that the symbol used to obtain data need not be the same as the VendorSymbol, which is the symbol the data
   ''' vendor uses to identify the financial instrument.
   ''' </remarks>
   Property Symbol As String

   ''' <summary>
   ''' Get or set the previous symbol.
   ''' This is the symbol of the contract before the last change.
   ''' </summary>
   ''' <remarks>
   ''' This allows the application to know the previous symbol of a contract when needed.
   ''' Note that the symbol used to obtain data need not be the same as the VendorSymbol, which is the symbol the data
   ''' vendor uses to identify the financial instrument.
   ''' </remarks>
   Property OldSymbol() As String 

   ''' <summary>
   ''' Get or set the underlying security symbol.
   ''' </summary>
   Property UnderlyingSymbol () As String 
   
   ''' <summary>
   ''' Whether the option contract is a call or put.
   ''' </summary>
   Property [Call]() As Boolean

   ''' <summary>
   ''' Get or set the strick price per share.
   ''' </summary>
   Property StrikePrice() As Single

   ''' <summary>
   ''' Get or set the expiration date.
   ''' </summary>
   Property ExpirationDate() As Date

   ''' <summary>
   ''' Get or Set the number of units of underlying or collateralized security for a standard option contract.
   ''' </summary>
   ''' <remarks>
   ''' Used to support odd lots, usually caused by a split (e.g. 3-for-1 splits).
   ''' </remarks>
   Property Unit() As Integer

    ''' <summary>
    ''' Determines if this optionContract represents data from the real chain or a historical chain
    ''' </summary>
    ''' <remarks></remarks>
    Property IsFromRealChain() As Boolean

End Interface
