using System.Resources;

namespace CustomDeploySysTray.Properties
{
	/// <summary>The texts of Properties/Resources.resx.</summary>
	internal static class Resources
	{
		private static readonly ResourceManager sm_oResourceManager = new ResourceManager("CustomDeploySysTray.Properties.Resources", typeof(Resources).Assembly);

		internal static string HoverOverText { get { return sm_oResourceManager.GetString("HoverOverText"); } }
		internal static string UpdateReadyText { get { return sm_oResourceManager.GetString("UpdateReadyText"); } }
		internal static string BaloonTitle { get { return sm_oResourceManager.GetString("BaloonTitle"); } }
	}
}
