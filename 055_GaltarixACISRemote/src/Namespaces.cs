// The namespace of this assembly's former name (AciNetCl), which ACINetworkClient.cs still imports.
namespace AciNetCl { internal class NamespaceMarker { } }
