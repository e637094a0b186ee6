namespace Galtarix.ACLicDefsLib
{
    /// <summary>
    /// The licence types by their ID at the licence server (the ones the suite's code names).
    /// </summary>
    public enum ACLicTypeEnumTag
    {
        ACLIC_SCANSTATION = 1,
        ACLIC_ENTERPRISE = 15,
        /// <summary>The licence each licensed remote site of a central site takes.</summary>
        ACLIC_ACIS_REMOTE_SITE = 36,
        ACLIC_ACIS_CAPTURE_SITE = 37
    }

    /// <summary>The period of a volume licence's periodic limit (the licence's PeriodicVolumeTime).</summary>
    public enum ACLicPeriodEnumTag
    {
        ACLIC_PERIOD_UNLIMITED = 0,
        ACLIC_PERIOD_MONTHLY = 1,
        ACLIC_PERIOD_YEARLY = 2
    }
}
