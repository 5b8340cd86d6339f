using System.Collections;
using Evvono.Data;

namespace Evvono.Collections
{
    /// <summary>
    /// Represents a strongly typed collection of <see cref="DataIndex"/> objects.
    /// </summary>	
    public class DataIndexCollection : System.Collections.CollectionBase
    {
        /// <summary>
        /// Initializes a new instance of <see cref="DataIndexCollection"/>.
        /// </summary>
        public DataIndexCollection()
        {
        }

        /// <summary>
        /// Represents the entry at the specified index of the <see cref="DataIndexCollection"/>.
        /// </summary>
        /// <param name="index">The zero-based index of the entry to locate in the collection.</param>
        /// <value>The entry at the specified index of the collection.</value>
        /// <exception cref="ArgumentOutOfRangeException"><paramref name="index"/> is outside the valid range of indexes for the collection.</exception>
        public Evvono.Data.DataIndex this[int index] 
        {
            // The cast throws InvalidCastException if a non-DataIndex was added through the
            // untyped IList interface.
            get { return ((Evvono.Data.DataIndex) (List[index])); }
            // Setting an entry replaces it without any type check of its own; only the parameter
            // type restricts values to DataIndex.
            set { List[index] = value; }
        }

        /// <summary>
        /// Adds a <see cref="Evvono.Data.DataIndex"/> with the specified value to the
        /// <see cref="DataIndexCollection"/> .
        /// </summary>
        /// <param name="Index">The <see cref="Evvono.Data.DataIndex"/> to add.</param>
        public void Add(Evvono.Data.DataIndex Index) 
        {
            // Nulls and duplicate entries are not rejected here.
            List.Add(Index);
        }

        /// <summary>
        /// Removes a specific <see cref="Evvono.Data.DataIndex"/> from the
        /// <see cref="DataIndexCollection"/> .
        /// </summary>
        /// <param name="Index">The <see cref="Evvono.Data.DataIndex"/> to remove from the <see cref="DataIndexCollection"/> .</param>
        /// <exception cref="ArgumentException"><paramref name="Index"/>  is not found in the Collection. </exception>
        public void Remove(Evvono.Data.DataIndex Index) 
        {
            // Removal uses Equals, which DataIndex does not override, so only the same instance
            // matches; two indexes with equal fields do not.
            List.Remove(Index);
        }

        /// <summary>
        /// Returns the index of a <see cref="Evvono.Data.DataIndex"/> in 
        /// the <see cref="DataIndexCollection"/> .
        /// </summary>
        /// <param name="Index">The <see cref="Evvono.Data.DataIndex"/> to locate.</param>
        /// <returns>
        /// The index of the <see cref="Evvono.Data.DataIndex"/> of <paramref name="Index"/> in the 
        /// <see cref="DataIndexCollection"/>, if found; otherwise, -1.
        /// </returns>
        public int IndexOf(Evvono.Data.DataIndex Index) 
        {
            // Like Remove, this compares by reference, so a separate object with identical fields
            // gives -1.
            return List.IndexOf(Index);
        }
        
        /// <summary>
        /// Determines whether a specfic <see cref="Evvono.Data.DataIndex"/> value is in 
        /// the <see cref="DataIndexCollection"/> .
        /// </summary>
        /// <param name="Index">The <see cref="Evvono.Data.DataIndex"/> value to locate.</param>
        /// <returns>true if the <see cref="Evvono.Data.DataIndex"/> value exists in the collection; otherwise, false.</returns>
        /// <seealso cref="DataIndexCollection.IndexOf"/>
        public bool Contains(Evvono.Data.DataIndex Index) 
        {
            // Returns true only when this exact instance is stored in the collection.
            return List.Contains(Index);
        }
    }
}
