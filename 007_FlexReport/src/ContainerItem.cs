/*
 * Base for layout items backed by a RenderArea, exposing the shared Render and Fragment under
 * typed names.
 */
using C1.Win.Document;

internal abstract class ContainerItem : LayoutItem
{
	public RenderArea Area
	{
		get
		{
			return (RenderArea)Render;
		}
		set
		{
			Render = value;
		}
	}

	public RenderAreaFragment AreaFragment
	{
		get 
		{
			return (RenderAreaFragment)Fragment;
		}
		set
		{
			Fragment = value;
		}
	}
}
