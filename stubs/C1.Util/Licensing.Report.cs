// Stand-in for the licensing library the report engine (007_FlexReport) and the 3D chart designer (003_Win) check
// their licence with. No licence can be found or activated in this build: every check answers
// "not licensed", so the report draws its evaluation watermark and the design-time check fails.
using System;

namespace C1.Util.Licensing
{
	/// <summary>How far a product licence got.</summary>
	public enum ActivationState
	{
		NotActivated = 0,
		TrialActivated = 1,
		ProductActivated = 2,
		Expired = 3,
	}

	/// <summary>A product as the licence describes it.</summary>
	public class ProductLicense
	{
		public ProductLicense()
		{
			Version = typeof(ProductLicense).Assembly.GetName().Version;
		}

		public Version Version { get; private set; }
	}

	/// <summary>The licence state of a product.</summary>
	public class LicenseState<TProduct> where TProduct : new()
	{
		internal LicenseState()
		{
			Product = new TProduct();
			State = ActivationState.NotActivated;
		}

		/// <summary>The version the licence was bought for ("v2024.1"), or null when there is none.</summary>
		public string LicensedVersion { get; internal set; }

		public ActivationState State { get; internal set; }

		public TProduct Product { get; private set; }
	}

	/// <summary>Finds the licences of a product.</summary>
	public static class LicenseManager<TProduct> where TProduct : new()
	{
		/// <summary>The licence found on the design machine: none in this build.</summary>
		public static LicenseState<TProduct> DesignTimeLicense
		{
			get { return new LicenseState<TProduct>(); }
		}
	}

	/// <summary>What the runtime check learnt about one component instance.</summary>
	public class LicenseDetails
	{
	}

	/// <summary>The result of the runtime licence check of a component.</summary>
	public class LicenseHolder<TDetails> where TDetails : new()
	{
		internal LicenseHolder(bool showNag)
		{
			y = showNag;
			Details = new TDetails();
		}

		/// <summary>True when the component must show its evaluation (nag) mark.</summary>
		public readonly bool y;

		public TDetails Details { get; private set; }
	}

	/// <summary>The runtime licence check.</summary>
	public static class ProviderInfo
	{
		/// <summary>
		/// Checks the licence of <paramref name="type"/> for <paramref name="instance"/>; with no licence available the
		/// result always asks for the evaluation mark.
		/// </summary>
		public static LicenseHolder<LicenseDetails> b(Type type, object instance)
		{
			return new LicenseHolder<LicenseDetails>(true);
		}

		/// <summary>
		/// Shows the name and version of the component's assembly (the 3D chart designer's About verb).
		/// </summary>
		public static void ShowAboutBox(object component)
		{
			System.Reflection.AssemblyName name = (component != null ? component.GetType() : typeof(ProviderInfo)).Assembly.GetName();
			System.Windows.Forms.MessageBox.Show(name.Name + " " + name.Version, "About");
		}
	}
}
