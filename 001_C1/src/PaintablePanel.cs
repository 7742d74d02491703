using System.Windows.Forms;

//Helper class to use double buffering and repaint after all drawing operations
//are completed
internal class PaintablePanel : Panel
{
	public PaintablePanel() : base()
	{
		// AllPaintingInWmPaint, UserPaint and DoubleBuffer are set together so the background and
		// foreground are drawn once into an off-screen buffer, avoiding flicker.
		this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
		this.SetStyle(ControlStyles.UserPaint, true);
		this.SetStyle(ControlStyles.DoubleBuffer, true);
	}

	protected override void OnPaint(PaintEventArgs e)
	{
		base.OnPaint(e);
		//Explicit event is better if some additional actions must be done
		//after painting is done
		if(MyPaint!=null)
			MyPaint(this, e);
	}
	event PaintEventHandler MyPaint;
	/// <summary>
	/// Handlers attached here run after the base Paint event, so they can draw over anything drawn
	/// by ordinary Paint subscribers.
	/// </summary>
	internal event PaintEventHandler CustomPaint
	{
		add
		{
			MyPaint += value;
		}
		remove
		{
			MyPaint -= value;
		}
	}
}
