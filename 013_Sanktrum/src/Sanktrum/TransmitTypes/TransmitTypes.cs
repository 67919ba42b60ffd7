using System;

namespace Sanktrum.TransmitTypes
{
	#region Interfaces

	/// <summary>
	/// Interface for TransmitTypes sent over the network
	/// </summary>
	public interface ITransmitType : ICloneable
	{
		// Size of transmission type
		int Size {get;}

		// Transmits data to a byte array
		byte[] ToData();

		// Parses data from a byte array
		ITransmitType Parse(byte[] inbuff);
	}
	#endregion

	#region Structures

	/// <summary>
	/// Relation between players
	/// </summary>
	public enum Relation
	{
		/// <summary>
		/// None is 0, so a Relation field that is never assigned reads as None rather than Neutral.
		/// </summary>
		None,
		Neutral,
		War,
		Ally
	}

	/// <summary>
	/// Members take implicit values 0 to 8 in declaration order, so inserting or reordering them
	/// changes every stored or transmitted value after that point.
	/// </summary>
	public enum Terrain
	{
		Plains,
		Mountains,
		Water,
		Hills,
		Rough,
		Forest,
		Castle,
		Fort,
		Unknown,
	}
	#endregion
}
