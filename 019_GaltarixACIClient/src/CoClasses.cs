namespace Galtarix.ACIClient
{
	/// <summary>The coclass interfaces of the ACI client type library that its classes name.</summary>
	public interface RemoteSiteUpgrade : _RemoteSiteUpgrade
	{
	}

	public interface Module : _Module
	{
	}

	/// <summary>What the ACI client's credential dialogs answer (_Client.ShowCredentialsDialog).</summary>
	public enum AuthDialogResult
	{
	}
}
