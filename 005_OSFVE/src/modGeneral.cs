/*
 * Shared constants: the log file name, integer colour values, and FLT_FLOOR, which is the negative
 * of float.MaxValue and so the lowest finite float.
 */
namespace OSFVE
{
    class modGeneral
    {
        public const string LOGFILE 	    = "VisualTrader.log";

        public const int DARKGREY       = 0x808080;
        public const int DARKRED        = 0xFF;
        public const int BRIGHTRED      = 0x80FF;
        public const int BRIGHTPURPLE   = 0xFF60E0;
        public const int GREEN          = 0xC000;
        public const int WHITE          = 0xFFFFFF;
        public const int BLACK          = 0x000000;
        public const float FLT_FLOOR = -3.4028235E+38F;
    } 
}
