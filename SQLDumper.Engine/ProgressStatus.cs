/*
 * Tracks progress at two levels at once, an overall count and a count for the current item, and
 * turns each into a whole percentage. Callers set ProgressStartDate and both maxima, then add
 * amounts through IncrementValue, which adds to both counters and raises the handler only when a
 * rounded percentage changes. SetItemCompletion tops up the current item to its maximum. Complete
 * forces both counters to their maxima and always raises the handler.
 */
using System;
using SQLDumper.Engine.Handlers;
namespace SQLDumper.Engine
{
	public class ProgressStatus
	{
		internal DateTime ProgressStartDate { get; set; }

		#region Variables
		private double maxCurrentItemValueExpected;
		#endregion

		#region Properties
		internal double MaxGlobalValueExpected { get; set; }
		internal double MaxCurrentItemValueExpected 
		{
			get
			{ 
				return this.maxCurrentItemValueExpected;
			}

			// Setting a new item maximum resets only the item counter and percentage, while the
			// global counter keeps adding across items.
			set
			{
				this.maxCurrentItemValueExpected = value;
				CurrentItemValue = 0;
				CurrentItemPercentage = 0;
			}
		}       

		internal double CurrentGlobalValue { get; set; }
		internal double CurrentItemValue { get; set; }

		public TimeSpan ElapsedTime { get; set; }
		public string CurrentItem { get; set; }
		public short CurrentGlobalPercentage { get; set; }
		public short CurrentItemPercentage { get; set; }

		#endregion

		#region Internal Performing Methods

		/// <summary>
		/// ElapsedTime is refreshed on every call, but listeners see it only when a percentage
		/// changes. Example: global maximum 1000 and increments of 3 give 0.3% then 0.6%, which
		/// round to 0 and 1, so only the second call raises.
		/// </summary>
		internal void IncrementValue(double increment, ProgressStatusEventHandler handler)
		{
			this.CurrentItemValue+=increment;
			this.CurrentGlobalValue+= increment;
			
			ElapsedTime = System.DateTime.Now - this.ProgressStartDate ;

			if (CalculatePercentages())
				if (handler != null)
					handler(this, null);
		}

		internal void SetItemCompletion(ProgressStatusEventHandler handler)
		{

			// Max with 0 keeps an item that already went past its maximum from lowering the
			// counters. Example: item maximum 50 and value 30 add 20 to both counters.
			double increments = System.Math.Max(0, this.MaxCurrentItemValueExpected - this.CurrentItemValue);
			this.IncrementValue(increments, handler);
		}

		/// <summary>
		/// Unlike IncrementValue, this raises the handler even if no percentage changed, so
		/// listeners always get a final status with both percentages at 100.
		/// </summary>
		internal void Complete(ProgressStatusEventHandler handler)
		{
			this.CurrentGlobalValue = this.MaxGlobalValueExpected;
			this.CurrentItemValue = this.MaxCurrentItemValueExpected;
			
			CalculatePercentages();

			ElapsedTime = System.DateTime.Now - this.ProgressStartDate ;

			if (handler != null)
			      handler(this, null);
		}
		#endregion

		#region Private Methods
		/// <summary>
		/// Returns true only when either rounded percentage differs from its value before the call.
		/// A zero or negative maximum counts as finished and shows 100. Convert.ToInt16 rounds
		/// halves to even, so 0.5% becomes 0 and 1.5% becomes 2.
		/// </summary>
		private bool CalculatePercentages()
		{
			bool hasChanges = false;
			short lastGlobalPercentage = this.CurrentGlobalPercentage;
			short lastItemPercentage = this.CurrentItemPercentage;

			if (this.MaxGlobalValueExpected > 0)
			     this.CurrentGlobalPercentage = System.Convert.ToInt16( 
                    System.Math.Min((this.CurrentGlobalValue / this.MaxGlobalValueExpected) * 100, 100) );
			else
                this.CurrentGlobalPercentage = 100;
			
			if (this.MaxCurrentItemValueExpected > 0)
			     this.CurrentItemPercentage = System.Convert.ToInt16(
                    System.Math.Min((this.CurrentItemValue / this.MaxCurrentItemValueExpected) * 100, 100)); 
			else
                this.CurrentItemPercentage = 100;

			if (this.CurrentGlobalPercentage > 100)
				this.CurrentGlobalPercentage = 100;

			// Rounding can reach 100 before the real end (for example 999.6 of 1000 rounds to
			// 100), so it is held at 99 until the value reaches the maximum.
			if (this.CurrentGlobalPercentage == 100 && CurrentGlobalValue < MaxGlobalValueExpected)
				this.CurrentGlobalPercentage = 99;

			if (this.CurrentItemPercentage > 100)
				this.CurrentItemPercentage = 100;

			// Same rule for the item: only a value at or past the item maximum shows 100.
			if (this.CurrentItemPercentage == 100 && CurrentItemValue < MaxCurrentItemValueExpected)
				this.CurrentItemPercentage = 99;

			if (this.CurrentGlobalPercentage != lastGlobalPercentage 
				|| this.CurrentItemPercentage != lastItemPercentage)
					hasChanges = true;

			return hasChanges;
		}
		#endregion
	}
}
