/*
 * Describes one scan result column, as exchanged with the server in the login result. Only the
 * fields marked DataMember are serialized; Table, Field and Intraday stay local. The static
 * methods map between enuScanDataType and CLR types. The mapping does not round-trip for Bit,
 * which becomes bool and maps back to Boolean.
 */
namespace LanraFen
{
    using System;
    using System.Runtime.Serialization;

    [DataContract]
    public class ScanDataColumn
    {
        [DataMember]
        public enuScanDataType Type;
        [DataMember]
        public short Id;
        [DataMember]
        public string Name;
        [DataMember]
        public string Description;
        [DataMember]
        public string Category;
        [DataMember]
        public short DisplayOrder;
        [DataMember]
        public short DisplayWidth;

        /// <summary>
        /// These three fields carry no DataMember, so DataContract serialization leaves them at
        /// their defaults on the receiving side.
        /// </summary>
        public string Table;
        public string Field;
        public bool Intraday;

        /// <summary>
        /// Decimal counts as numeric here and maps to decimal in ScanDataTypeToSystemType.
        /// </summary>
        public bool IsNumeric()
        {
            // Bit, Boolean, String and DateTime count as non-numeric.
            return (
                this.Type == enuScanDataType.Byte
                || this.Type == enuScanDataType.Decimal
                || this.Type == enuScanDataType.Double
                || this.Type == enuScanDataType.Float
                || this.Type == enuScanDataType.Int16
                || this.Type == enuScanDataType.Int32
                || this.Type == enuScanDataType.Int64);
        }

        /// <summary>
        /// Bit and Boolean both map to bool. Any value without a case below throws.
        /// </summary>
        public static Type ScanDataTypeToSystemType(enuScanDataType scanType)
        {
            switch (scanType)
            {
                case enuScanDataType.Bit:
                    return typeof(bool);
                case enuScanDataType.Byte:
                    return typeof(byte);
                case enuScanDataType.Boolean:
                    return typeof(bool);
                case enuScanDataType.Int16:
                    return typeof(short);
                case enuScanDataType.Int32:
                    return typeof(int);
                case enuScanDataType.Int64:
                    return typeof(long);
                case enuScanDataType.Float:
                    return typeof(float);
                case enuScanDataType.Double:
                    return typeof(double);
                case enuScanDataType.Decimal:
                    return typeof(decimal);
                case enuScanDataType.String:
                    return typeof(string);
                case enuScanDataType.DateTime:
                    return typeof(DateTime);
                default:
                    throw new ArgumentOutOfRangeException("ScanDataType not recognized: " + scanType);
            }
        }

        /// <summary>
        /// Types are compared exactly, so a nullable type such as int? throws, as does any unlisted
        /// type such as sbyte. bool always maps to Boolean and never to Bit.
        /// </summary>
        public static enuScanDataType SystemTypeToScanDataType(Type systemType)
        {
            if (systemType == typeof(double))
            {
                return enuScanDataType.Double;
            }
            if (systemType == typeof(float))
            {
                return enuScanDataType.Float;
            }
            if (systemType == typeof(decimal))
            {
                return enuScanDataType.Decimal;
            }
            if (systemType == typeof(short))
            {
                return enuScanDataType.Int16;
            }
            if (systemType == typeof(int))
            {
                return enuScanDataType.Int32;
            }
            if (systemType == typeof(long))
            {
                return enuScanDataType.Int64;
            }
            if (systemType == typeof(string))
            {
                return enuScanDataType.String;
            }
            if (systemType == typeof(byte))
            {
                return enuScanDataType.Byte;
            }
            if (systemType == typeof(bool))
            {
                return enuScanDataType.Boolean;
            }
            if (systemType == typeof(DateTime))
            {
                return enuScanDataType.DateTime;
            }
            throw new ArgumentOutOfRangeException("System Type not recognized: " + systemType.ToString());
        }

        /// <summary>
        /// Throws for types that ScanDataTypeToSystemType does not map.
        /// </summary>
        public Type SystemType
        {
            get
            {
                return ScanDataTypeToSystemType(this.Type);
            }
        }
    }
}
