using System;
using NDS;

namespace LanraFen
{
   /* 
    * The actual definitions exist in the RenveDorLibSM, but we redefine
    * them here as well to make them "internal objects" for use by the Provider.
    * Circumvents assembly & visibility issues.
    */
   public enum enuFieldId : short
   {
      /// <summary>
      /// Zero means no field.
      /// </summary>
      enuNotSet = 0,
      enuAsk = 1,
      enuBid = 4,
      enuChange = 15,
      enuChangePct = 16,
      enuLast = 35,
      enuHigh = 34,
      enuLow = 36,
      enuName = 42,
      enuOpen = 46,
      enuPrevClose = 75,
      enuClose = 17,
      enuSymbol = 97,
      enuTradeTime = 98,
      enuVolume = 99,
      enuPatName1M = 100,
      enuPatDir1M = 101,
      enuPatStr1M = 102,
      enuPatDate1M = 103,
      enuPatName5M = 104,
      enuPatDir5M = 105,
      enuPatStr5M = 106,
      enuPatDate5M = 107,
      enuPatName15M = 108,
      enuPatDir15M = 109,
      enuPatStr15M = 110,
      enuPatDate15M = 111,
      enuPatName30M = 112,
      enuPatDir30M = 113,
      enuPatStr30M = 114,
      enuPatDate30M = 115,
      enuPatName60M = 116,
      enuPatDir60M = 117,
      enuPatStr60M = 118,
      enuPatDate60M = 119,
      enuPatNameDaily = 120,
      enuPatDirDaily = 121,
      enuPatStrDaily = 122,
      enuPatDateDaily = 123,
      enuTodayChangePct = 124,
      enuTradingHalted = 125,
      enuEnteredAt = 126

   }

   /// <summary>
   /// Selects which login credentials are meant: the ID, the password, or both.
   /// </summary>
   public enum enuLoginInfo : int
   {
      enuDalrizaID = 0,
      enuPassword = 1,
      enuBoth = 2
   }

   /// <summary>
   /// The numbers are the wire values of the column types.
   /// </summary>
   public enum enuScanDataType : int
   {
      Unknown = -1,
      Bit = 1,
      Byte = 2,
      Boolean = 3,
      Int16 = 4,
      Int32 = 5,
      Int64 = 6,
      Float = 7,
      Double = 8,
      Decimal = 9,
      String = 10,
      DateTime = 11
   }
}
