using System;
using System.Collections;
using System.ComponentModel;

namespace C1.Win.C1Chart
{
	/// <summary>
	/// Maintains a collection of AlarmZones in the ChartArea.
	/// </summary>
	public class AlarmZonesCollection : System.Collections.CollectionBase
	{
		private ChartPanel m_owner;

		/// <summary>Initializes a new instance of the AlarmZonesCollection class.</summary>
		public AlarmZonesCollection()
		{
			m_owner = null;
		}

		internal AlarmZonesCollection(ChartPanel owner)
		{
			m_owner = owner;
		}

		internal void CopyFrom(AlarmZonesCollection src)
		{
			this.Clear();
			foreach (AlarmZone azone in src)
				AddNewZone().CopyFrom(azone);
		}

		internal ChartPanel ChartOwner
		{
			get { return m_owner; }
			set { m_owner = value; }
		}


		/// <summary>
		/// Picks the lowest unused name of the form zone0, zone1 and so on.
		/// </summary>
		private string getDefaultZoneName()
		{
			string name = null;
			int i = 0;
			do
			{
				name = "zone" + i.ToString();
				++i;
			} while (null != this[name]);
			return name;
		}

		internal void NotifyChanges()
		{
			if (ChartOwner != null)
				ChartOwner.NotifyChanges();
		}

		#region properties
		/// <summary>
		/// Gets the specified AlarmZone from the collection by numeric index
		/// </summary>
		[LocalizedDescription("Gets the specified AlarmZone from the collection by numeric index")]
		[RefreshProperties(RefreshProperties.Repaint)]
		public AlarmZone this[int index]
		{
			// Throws ArgumentOutOfRangeException for an index outside the list.
			get { return (AlarmZone)(InnerList[index]); }
		}

		/// <summary>
		/// Gets the specified AlarmZone from the collection by name
		/// </summary>
		[LocalizedDescription("Gets the specified AlarmZone from the collection by name")]
		public AlarmZone this[string name]
		{
			get
			{
				// Returns the first zone whose name matches, or null when none does.
				for (int i = 0; i < InnerList.Count; i++)
				{
					AlarmZone iZone = (AlarmZone)(InnerList[i]);
					if (iZone.Name == name)
						return iZone;
				}
				return null;
			}
		}
		#endregion

		/// <summary>Removes the specified azone from the collection.</summary>
		/// <param name="azone">The azone to remove from the collection.  
		/// The Name property is used to locate the correct azone to remove.</param>
		public void Remove(AlarmZone azone)
		{
			List.Remove(azone);
		}

		#region validation
		/// <summary>
		/// Only a zone with no owner yet is attached and named. Add also reaches OnInsert, but by
		/// then the zone has an owner, so naming happens only once.
		/// </summary>
		private void setName(AlarmZone azone)
		{
			if (null == azone.Chart)
				azone.Attach(m_owner, getDefaultZoneName());
		}

		public int Add(AlarmZone azone)
		{
			setName(azone);
			return List.Add(azone);
		}
		public void Insert(int index, AlarmZone azone)
		{
			setName(azone);
			List.Insert(index, azone);
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AlarmZone"/> class and adds it to the collection.
		/// </summary>
		/// <returns>The new <see cref="AlarmZone"/> instance added to the collection.</returns>
		public AlarmZone AddNewZone()
		{
			AlarmZone newZone = new AlarmZone();
			Add(newZone);
			return newZone;
		}

		/// <summary>
		/// Initializes a new instance of the <see cref="AlarmZone"/> class and inserts it to the collection at the specified index.
		/// </summary>
		/// <returns>The new <see cref="AlarmZone"/> instance inserted to the collection.</returns>
		/// <param name="index">Index of the new AlarmZone instance.</param>
		public AlarmZone InsertNewZone(int index)
		{
			AlarmZone newZone = new AlarmZone();
			Insert(index, newZone);
			return newZone;
		}

		/// <summary>
		/// Returns the alarm zone holding the point given in screen co-ordinates
		/// </summary>
		/// <param name="XCoord">The X coordinate</param>
		/// <param name="YCoord">The Y coordinate</param>
		/// <returns>The AlarmZone containing the point, or null if no AlarmZone contains the point</returns>
		public AlarmZone AlarmZoneAtCoord(int XCoord, int YCoord)
		{
			// When zones overlap, the earliest matching zone in the collection wins.
			foreach (AlarmZone azone in this)
			{
				if (azone.IsInsideZone(XCoord, YCoord))
					return azone;
			}
			return null;
		}

		#endregion

		#region collection inserting/removing - handle validation
		protected override void OnInsert(int index, object value)
		{
			this.setName((AlarmZone)value);
			base.OnInsert(index, value);
		}

		protected override void OnInsertComplete(int index, object value)
		{
			base.OnInsertComplete(index, value);
			this.NotifyChanges();
		}
		
		protected override void OnClearComplete()
		{
			base.OnClearComplete ();
			this.NotifyChanges();
		}

		protected override void OnRemoveComplete(int index, object value)
		{
			base.OnRemoveComplete(index, value);
			this.NotifyChanges();
		}
		#endregion
	}
}
