namespace M48Lib.Forms.DDF
{
    /// <summary>Market names and the customisation codes of the high-definition family.</summary>
    public static class GlobalResources
    {
        public const string EUROPE = "EUROPE";
        public const string USA = "USA";
        public const string JAPAN = "JAPAN";
        public const string BRASIL = "BRASIL";
        public const byte CUST_ALFAHD = 4;
        public const byte CUST_GIULIAHD = 5;
        public const byte CUST_STELVIOHD = 6;
        public const byte CUST_MULTIAHD = 7;
    }
}
