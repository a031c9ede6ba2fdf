/*
 * Opens per-user configuration sections stored in the registry under the product's user root key:
 * the root itself, the active profile named by the CPROFILE system variable, or one dialog's
 * settings under that profile. Each call builds a fresh section, so no state is shared.
 */
using System;
using EvnoTec.ZaldeLix.DatabaseServices;

namespace EvnoTec.ZaldeLix.ApplicationServices
{
	public sealed class UserConfigurationManager
	{
		private unsafe UserConfigurationManager()
		{
		}

		public static unsafe IConfigurationSection OpenDialogSection(object dialog)
		{
			Type type = dialog.GetType();
			string text = type.FullName;
			// The section name is taken from the first ConfigurationSectionNameAttribute declared
			// on the type itself, ignoring inherited ones; without one, the full type name is
			// used.
			object[] customAttributes = type.GetCustomAttributes(typeof(ConfigurationSectionNameAttribute), false);
			if (customAttributes.Length > 0)
			{
				ConfigurationSectionNameAttribute configurationSectionNameAttribute = (ConfigurationSectionNameAttribute)customAttributes[0];
				text = configurationSectionNameAttribute.Name;
			}
			// CPROFILE is read on each call, so the path follows whichever profile is active at
			// that moment.
			return new ConfigurationSectionOnRegistry(-2147483647, HostApplicationServices.Current.UserRegistryProductRootKey + "\\Profiles\\" + Convert.ToString(Application.GetSystemVariable("CPROFILE")) + "\\UserInterfaceSettings\\" + text, false);
		}

		public static unsafe IConfigurationSection OpenCurrentProfile()
		{
			return new ConfigurationSectionOnRegistry(-2147483647, HostApplicationServices.Current.UserRegistryProductRootKey + "\\Profiles\\" + Convert.ToString(Application.GetSystemVariable("CPROFILE")), false);
		}

		public static unsafe IConfigurationSection OpenGlobalSection()
		{
			return new ConfigurationSectionOnRegistry(-2147483647, HostApplicationServices.Current.UserRegistryProductRootKey, false);
		}

		internal static unsafe UserConfigurationManager Create()
		{
			return new UserConfigurationManager();
		}
	}
}
