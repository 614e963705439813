namespace CommonLib
{
    public static class GlobalConsts
    {
        /// <summary>
        /// Name given to the value-strip meter of BaseMeterAdv.
        /// </summary>
        public const string AdvProgressMeterName = "AdvProgressMeter";
    }
}
