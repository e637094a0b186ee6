namespace ACConfig
{
    /// <summary>The suite's configuration (ACConfig.xml under the server path) for COM clients.</summary>
    public class clsConfig
    {
        /// <summary>The whole configuration as XML.</summary>
        public string ConfigXml
        {
            get { return new Galtarix.ACConfiguration.ACConfig().Read(); }
        }
    }
}
