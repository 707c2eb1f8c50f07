/*
 * Keeps an ordered, growable list of IAECMaterial items in an array that doubles when full. The
 * array, the item count and the uniqueness flag all live in one nested Data object. The list
 * shares that object with its enumerators and with the read-only wrappers made by ReadOnly, so
 * those see every change made through the list. When IsUnique is on, adds, inserts and indexer
 * writes first check by reference that the item is not already present. Further methods walk the
 * items and pass visualization-material work and value copying on to each AECMaterial, skipping
 * items of any other type.
 */
using System;
using System.Collections;
using Torvolio.CaltaRa.Materials;
using Torvolio.PrilaZo;

namespace Torvolio.CaltaRa.Collections
{
	/// <summary>
	/// Represents a collection of AEC materials.
	/// </summary>
	[Serializable] public class AECMaterialList: IAECMaterialList, IAECMaterialCollection, IList, ICollection, IEnumerable, ICloneable, ICopyable<AECMaterialList>, IAssignableObject
	{
		/// <summary>
		/// Holds all list state; it is readonly because a read-only wrapper and any open
		/// enumerators keep the same Data instance and must keep seeing this list's changes.
		/// </summary>
		[NineRays.Obfuscator.NotObfuscateAttribute]
		private readonly Data	_data;
		
		/// <summary>
		/// Wraps an existing Data without copying it; the read-only wrapper uses this so both
		/// objects share the same array, count and uniqueness flag.
		/// </summary>
		private							AECMaterialList			(Data						b					)
											{
											_data=b;
											}
		
		public										AECMaterialList			(													)
											{
											_data=new Data(				);
											// Starts with 16 free slots, the same size as
											// Data.DefaultCapacity.
											_data.Items=new IAECMaterial[16];
											}
		
		public										AECMaterialList			(int						capacity			)
											{
											if(capacity<0)
												{
												throw new BaseArgumentOutOfRangeException("capacity",capacity,"Argument cannot be negative.");
												}
											_data=new Data(				);
											// A capacity of 0 gives an empty array; the first Add
											// then grows it to 16 through EnsureCapacity.
											_data.Items=new IAECMaterial[capacity];
											}
		
		public										AECMaterialList			(AECMaterialList			collection			)
											{
											if(collection==null)
												{
												throw new BaseArgumentNullException("collection");
												}
											_data=new Data(				);
											// The new array is sized to the source count, so a
											// source of 20 items gives a full 20-slot array, and
											// the next Add doubles it to 40.
											_data.Items=new IAECMaterial[collection.Count];
											// Passes the source count so only live items are
											// copied, not the empty slots past Count; the new list
											// starts with IsUnique false, so no duplicate check
											// runs here.
											AddRange(collection._data.Items,collection.Count);
											}
		
		public										AECMaterialList			(IAECMaterial[]			array				)
											{
											if(array==null)
												{
												throw new BaseArgumentNullException("array");
												}
											_data=new Data(				);
											_data.Items=new IAECMaterial[array.Length];
											AddRange(array,array.Length);
											}
		
		public virtual	int							Capacity				{
																			get
																						{
																						return _data.Items.Length;
																						}

																			set
																						{
																						// Shrinking below Count would drop items, so that is
																						// refused; an equal value is allowed and trims the
																						// array exactly.
																						if(value<_data.Count)
																							{
																							throw new BaseArgumentOutOfRangeException("Capacity",value,"Value cannot be less than Count.");
																							}
																						// SetCapacity(0) on an empty list allocates 16 slots
																						// rather than an empty array.
																						_data.SetCapacity(value);
																						}
																			}
		
		public				int							Count					{
																			get
																						{
																						return _data.Count;
																						}
																			}
		
		public virtual	bool						IsFixedSize				{
																			get
																						{
																						return false;
																						}
																			}
		
		public virtual	bool						IsReadOnly				{
																			get
																						{
																						return false;
																						}
																			}
		
		public				bool						IsSynchronized			{
																			get
																						{
																						return false;
																						}
																			}
		
		public virtual	bool						IsUnique				{
																			get
																						{
																						return _data.IsUnique;
																						}
																			set
																						{
																						// Setting the current value again does nothing, so
																						// no check runs.
																						if(value==_data.IsUnique)
																							{
																							return;
																							}
																						if(value==true)
																							{
																							// Turning uniqueness on checks the existing items
																							// first; on a duplicate it throws
																							// InvalidOperationException and the flag stays
																							// false. Turning it off needs no check.
																							CheckUnique();
																							}
																						_data.IsUnique=value;
																						}
																			}
		
		public virtual	IAECMaterial				this	[int			index	]
																			{
																			get
																						{
																						if(index<0)
																							{
																							throw new BaseArgumentOutOfRangeException("index",index,"Argument cannot be negative.");
																							}
																						// Only live slots up to Count are readable, even
																						// though the array may be longer.
																						if(index>=_data.Count)
																							{
																							throw new BaseArgumentOutOfRangeException("index",index,"Argument must be less than Count.");
																							}
																						return _data.Items[index];
																						}

																			set
																						{
																						if(index<0)
																							{
																							throw new BaseArgumentOutOfRangeException("index",index,"Argument cannot be negative.");
																							}
																						if(index>=_data.Count)
																							{
																							throw new BaseArgumentOutOfRangeException("index",index,"Argument must be less than Count.");
																							}
																						if(_data.IsUnique==true)
																							{
																							// The slot being overwritten is ignored, so writing
																							// an item back to its own index passes: with [A,B],
																							// this[0]=A succeeds but this[0]=B throws because B
																							// is already at index 1.
																							CheckUnique(value,index);
																							}
																						_data.Items[index]=value;
																						}
																			}

		object IList.this[int index]
																			{
																			get
																						{
																						return this[index];
																						}
																			set
																						{
																						// A value that is not an IAECMaterial throws
																						// InvalidCastException from this cast.
																						this[index]=(IAECMaterial)value;
																						}
																			}
		
		public				object					SyncRoot				{
																			get
																						{
																						// The lock object is the shared Data, so a list and
																						// its read-only wrapper lock on the same object.
																						return _data;
																						}
																			}
		
		public virtual	int							Add						(IAECMaterial			value				)
											{
											if(_data.IsUnique==true)
												{
												// The check runs before anything changes, so a
												// duplicate leaves the list untouched.
												CheckUnique(value);
												}
											int		index=_data.Count;
											if(index==_data.Items.Length)
												{
												// Grows only when every slot is used: with 16 items
												// in 16 slots, EnsureCapacity(17) doubles the array
												// to 32.
												_data.EnsureCapacity(index+1);
												}
											_data.Items[index]=value;
											// Post-increment returns the old Count, which is the
											// index the item was stored at.
											return _data.Count++;
											}

		int IList.Add(object value)
											{
											return Add((IAECMaterial)value);
											}
		
		public virtual	void						AddRange				(AECMaterialList		collection			)
											{
											if(collection==null)
												{
												throw new BaseArgumentNullException("collection");
												}
											// Passes the source count so empty slots past Count
											// are not copied.
											AddRange(collection._data.Items,collection.Count);
											}
		
		public virtual	void						AddRange				(IAECMaterial[]			array				)
											{
											if(array==null)
												{
												throw new BaseArgumentNullException("array");
												}
											AddRange(array,array.Length);
											}
		
		public				int						BinarySearch			(IAECMaterial			value,IComparer		comparer		)
											{
											// Searches only the live items; they must already be
											// sorted by the same comparer. As with
											// Array.BinarySearch, a miss returns the bitwise
											// complement of the place where the value would be
											// inserted.
											return Array.BinarySearch(_data.Items,0,_data.Count,value,comparer);
											}
		
		public				int						BinarySearch			(int					index,int			count,
																			 IAECMaterial			value,IComparer		comparer		)
											{
											if(index<0)
												{
												throw new BaseArgumentOutOfRangeException("index",index,"Argument cannot be negative.");
												}
											if(count<0)
												{
												throw new BaseArgumentOutOfRangeException("count",count,"Argument cannot be negative.");
												}
											// Example: with Count 10, index 7 and count 4 reach
											// slot 10, one past the end, so this throws.
											if(index+count>_data.Count)
												{
												throw new ArgumentException("Arguments denote invalid range of elements.");
												}
											return Array.BinarySearch(_data.Items,index,count,value,comparer);
											}
		
		public virtual	void						Clear					(													)
											{
											if(_data.Count==0)
												{
												return;
												}
											// Only the live slots are nulled; the array keeps its
											// length, so Capacity does not change.
											Array.Clear(_data.Items,0,_data.Count);
											_data.Count=0;
											}
		
		public virtual	object					Clone					(													)
											{
											// Makes a shallow copy: the new list gets an array
											// sized exactly to Count that holds the same item
											// references and the same uniqueness flag.
											AECMaterialList	list=new AECMaterialList(_data.Count);
											Array.Copy(_data.Items,0,list._data.Items,0,_data.Count);
											list._data.Count=_data.Count;
											list._data.IsUnique=_data.IsUnique;
											return list;
											}
		
		public				bool						Contains				(IAECMaterial			value				)
											{
											return IndexOf(value)>=0;
											}

		bool IList.Contains(object value)
											{
											return Contains((IAECMaterial)value);
											}
		
		/// <summary>
		/// Makes a deep copy: each non-null item is duplicated through its ICloneable.Clone, and
		/// null entries stay null at the same index. An item that does not implement ICloneable
		/// makes the cast throw InvalidCastException.
		/// </summary>
		public				AECMaterialList			Copy					(													)
											{
											int					count=_data.Count;
											AECMaterialList		list=new AECMaterialList(count);
											IAECMaterial[]		ami		=_data.Items;
											IAECMaterial[]		amoi	=list._data.Items;
											for(int i=0;i<count;++i)
												{
												if(ami[i]!=null)
													{
													amoi[i]=(IAECMaterial)((ICloneable)ami[i]).Clone();
													}
												}
											list._data.Count=count;
											return list;
											}
		
		public	void								CopyTo					(IAECMaterial[]			array				)
											{
											((ICollection)this).CopyTo(array,0);
											}
		
		public	void								CopyTo					(IAECMaterial[]			array,int arrayIndex	)
											{
											((ICollection)this).CopyTo(array,arrayIndex);
											}
		
		void ICollection.CopyTo						(Array					array,int arrayIndex	)
											{
											// Checks the target before copying, so a target that
											// is too small throws ArgumentException before any
											// element is written.
											_data.CheckTargetArray(array,arrayIndex);
											Array.Copy(_data.Items,0,array,arrayIndex,_data.Count);
											}
		
		public				IAECMaterialEnumerator	GetEnumerator			(													)
											{
											// The enumerator reads the shared Data directly, so it
											// sees the live items rather than a snapshot.
											return new Enumerator(_data);
											}

		IEnumerator IEnumerable.GetEnumerator()
											{
											return (IEnumerator)GetEnumerator();
											}
		
		public				int						IndexOf					(IAECMaterial			value				)
											{
											int					count=_data.Count;
											IAECMaterial[]		items=_data.Items;
											// Nulls get their own loop; otherwise items are
											// compared with == on the interface type, which
											// compares references, so two distinct but equal
											// materials never match.
											if(value==null)
												{
												for(int i=0;i<count;++i)
													if(items[i]==null)
														return i;
												return -1;
												}
											for(int i=0;i<count;++i)
												if(value==items[i])
													return i;
											return -1;
											}

		int IList.IndexOf(object value)
											{
											return IndexOf((IAECMaterial)value);
											}
		
		public virtual	void						Insert					(int					index,IAECMaterial		value				)
											{
											int					count=_data.Count;
											if(index<0)
												{
												throw new BaseArgumentOutOfRangeException("index",index,"Argument cannot be negative.");
												}
											// An index equal to Count is allowed and appends the
											// item at the end.
											if(index>count)
												{
												throw new BaseArgumentOutOfRangeException("index",index,"Argument cannot exceed Count.");
												}
											if(_data.IsUnique==true)
												{
												CheckUnique(value);
												}
											if(count==_data.Items.Length)
												{
												_data.EnsureCapacity(count+1);
												}
											if(index<count)
												{
												// Moves the tail up one slot to free the index:
												// inserting at 1 with Count 4 moves items 1..3 to
												// 2..4.
												Array.Copy(_data.Items,index,_data.Items,index+1,count-index);
												}
											_data.Items[index]=value;
											_data.Count++;
											}

		void IList.Insert(int index,object value)
											{
											Insert(index,(IAECMaterial)value);
											}
		
		public static		AECMaterialList			ReadOnly				(AECMaterialList		collection			)
											{
											if(collection==null)
												{
												throw new BaseArgumentNullException("collection");
												}
											// The wrapper shares this list's Data, so later
											// changes made through the original list show through
											// it, while every mutator on the wrapper throws.
											return new ReadOnlyAECMaterialList(collection._data);
											}
		
		public				void					Remove					(IAECMaterial			value				)
											{
											// A value that is not present is ignored silently; on
											// a read-only wrapper this also means no exception
											// unless the value is found.
											int		index=IndexOf(value);
											if(index>=0)
												{
												RemoveAt(index);
												}
											}

		void IList.Remove(object value)
											{
											Remove((IAECMaterial)value);
											}
		
		public virtual	void						RemoveAt				(int					index				)
											{
											int					count=_data.Count;
											IAECMaterial[]		items=_data.Items;
											if(index<0)
												{
												throw new BaseArgumentOutOfRangeException("index",index,"Argument cannot be negative.");
												}
											if(index>=count)
												{
												throw new BaseArgumentOutOfRangeException("index",index,"Argument must be less than Count.");
												}
											// The pre-decrement makes count the index of the last
											// live item: removing index 1 with Count 5 sets count
											// to 4 and moves items 2..4 down to 1..3.
											if(index<--count)
												{
												Array.Copy(items,index+1,items,index,count-index);
												}
											// Nulls the vacated last slot so the array no longer
											// holds a reference to the moved item.
											items[count]=null;
											_data.Count--;
											}
		
		public virtual	void						RemoveRange				(int					index,int			count				)
											{
											if(index<0)
												{
												throw new BaseArgumentOutOfRangeException("index",index,"Argument cannot be negative.");
												}
											if(count<0)
												{
												throw new BaseArgumentOutOfRangeException("count",count,"Argument cannot be negative.");
												}
											if(index+count>_data.Count)
												{
												throw new ArgumentException("Arguments denote invalid range of elements.");
												}
											if(count==0)
												{
												return;
												}
											// Count is lowered first so it marks the end of the
											// items that remain: Count 10, index 2, count 3 gives
											// Count 7, moves items 5..9 to 2..6, then clears slots
											// 7..9.
											_data.Count-=count;
											if(index<_data.Count)
												{
												Array.Copy(_data.Items,index+count,_data.Items,index,_data.Count-index);
												}
											// Clears the vacated slots at the end so nothing past
											// Count keeps a reference.
											Array.Clear(_data.Items,_data.Count,count);
											}
		
		public virtual	void						Reverse					(													)
											{
											if(_data.Count>1)
												{
												Array.Reverse(_data.Items,0,_data.Count);
												}
											}
		
		public virtual	void						Reverse					(int					index,int			count				)
											{
											if(index<0)
												{
												throw new BaseArgumentOutOfRangeException("index",index,"Argument cannot be negative.");
												}
											if(count<0)
												{
												throw new BaseArgumentOutOfRangeException("count",count,"Argument cannot be negative.");
												}
											if(index+count>_data.Count)
												{
												throw new ArgumentException("Arguments denote invalid range of elements.");
												}
											if(count>1 && _data.Count>1)
												{
												Array.Reverse(_data.Items,index,count);
												}
											}
		
		public virtual	void						Sort					(													)
											{
											if(_data.Count>1)
												{
												// Without a comparer, Array.Sort relies on the
												// items' own IComparable implementation.
												Array.Sort(_data.Items,0,_data.Count);
												}
											}
		
		public virtual	void						Sort					(IComparer				comparer			)
											{
											if(_data.Count>1)
												{
												Array.Sort(_data.Items,0,_data.Count,comparer);
												}
											}
		
		public virtual	void						Sort					(int					index,int			count,
																			 IComparer				comparer			)
											{
											if(index<0)
												{
												throw new BaseArgumentOutOfRangeException("index",index,"Argument cannot be negative.");
												}
											if(count<0)
												{
												throw new BaseArgumentOutOfRangeException("count",count,"Argument cannot be negative.");
												}
											if(index+count>_data.Count)
												{
												throw new ArgumentException("Arguments denote invalid range of elements.");
												}
											if(count>1 && _data.Count>1)
												{
												Array.Sort(_data.Items,index,count,comparer);
												}
											}
		
		public				IAECMaterial[]			ToArray					(													)
											{
											IAECMaterial[]		array=new IAECMaterial[_data.Count];
											Array.Copy(_data.Items,array,_data.Count);
											return array;
											}
		
		public virtual	void						TrimToSize				(													)
											{
											// Shrinks the array to exactly Count; an empty list
											// still ends with 16 slots because SetCapacity never
											// allocates a zero-length array.
											_data.SetCapacity(_data.Count);
											}
		
		public				bool						ContainsReference		(IAECMaterial			item				)
											{
											return IndexOfReference(item)>=0;
											}
		
		public				int						IndexOfReference		(IAECMaterial			item				)
											{
											int		count=this.Count;
											for(int	i=0;i<count;++i)
												{
												// Both sides are cast to object, so this is a plain
												// identity test; it reads through the indexer, which
												// also checks the bounds.
												if((object)this[i]==(object)item)
													{
													return i;
													}
												}
											return -1;
											}
		
		
		public				void					InstantiateVisuMaterials(bool					onlyIfNeeded		)
											{
											int count=Count;
											for(int i=0;i<count;++i)
												{
												// Only concrete AECMaterial items have visualization
												// materials loaded; items of any other IAECMaterial
												// type are skipped.
												AECMaterial material=this._data.Items[i] as AECMaterial;
												if(material==null)
													{
													continue;
													}
												// With onlyIfNeeded, materials that already have a
												// visualization material keep it; without it, every
												// AECMaterial loads again.
												if(onlyIfNeeded==true && material.VisuMaterial!=null)
													{
													continue;
													}
												material.LoadVisuMaterial();
												}
											}
		
		public				bool					ContainsVisuMaterial(Torvolio.CyVisu.Public.IMaterial visuMaterial)
											{
											return this.IndexOfVisuMaterial(visuMaterial)>=0;
											}
		
		public				int						IndexOfVisuMaterial	(Torvolio.CyVisu.Public.IMaterial visuMaterial)
											{
											int count=this.Count;
											for(int i=0;i<count;++i)
												{
												// Matches by identity of the item's VisuMaterial,
												// read through the interface for any item type; a
												// null argument matches the first item whose
												// VisuMaterial is null.
												if(object.ReferenceEquals(this._data.Items[i].VisuMaterial,visuMaterial)==true)
													{
													return i;
													}
												}
											return -1;
											}

		public				void					CloneOrInstantiateVisuMaterials()
											{
											int count=this.Count;
											for(int i=0;i<count;++i)
												{
												AECMaterial material=this._data.Items[i] as AECMaterial;
												if(material==null)
													{
													continue;
													}

												// Loads a visualization material when there is none
												// and clones the existing one otherwise, so each
												// AECMaterial ends up with one of its own.
												if(material.VisuMaterial==null)
													{
													material.LoadVisuMaterial();
													}
												else
													{
													material.CloneVisuMaterial();
													}
												}
											}
		
		public				void					CloneVisuMaterials(		)
											{
											int count=this.Count;
											for(int i=0;i<count;++i)
												{
												// Unlike the neighboring methods, this calls every
												// item through the interface with no AECMaterial
												// type filter.
												this._data.Items[i].CloneVisuMaterial();
												}
											}

		public				void					DisposeVisuMaterials()
											{
											int count=this.Count;
											for(int i=0;i<count;++i)
												{
												AECMaterial material=this._data.Items[i] as AECMaterial;
												if(material==null)
													{
													continue;
													}
												material.DisposeVisuMaterial();
												}
											}
		
		public				void					UpdateVisuMaterials(Torvolio.CyVisu.Collections.MaterialList visuMaterials)
											{
											int count=this.Count;
											for(int i=0;i<count;++i)
												{
												AECMaterial material=this._data.Items[i] as AECMaterial;
												if(material==null)
													{
													continue;
													}
												material.UpdateVisuMaterials(visuMaterials);
												}
											}
		
		public void					ResetVisuMaterialIndices()
											{
											int count=this.Count;
											for(int i=0;i<count;++i)
												{
												AECMaterial material=this._data.Items[i] as AECMaterial;
												if(material==null)
													{
													continue;
													}
												material.ResetVisuMaterialIndex();
												}
											}
		
		public void					RestoreVisuMaterialReferences(Torvolio.CyVisu.Collections.MaterialList visuMaterials)
											{
											int count=this.Count;
											for(int i=0;i<count;++i)
												{
												AECMaterial material=this._data.Items[i] as AECMaterial;
												if(material==null)
													{
													continue;
													}
												material.RestoreVisuMaterialReference(visuMaterials);
												}
											}
		
		public	 Torvolio.CyVisu.Public.IMaterial	FindVisuMaterial		(Guid					materialGuid		)
											{
											int count=this.Count;
											for(int i=0;i<count;++i)
												{
												// Returns the first item's visualization material
												// whose GUID matches, skipping items without one;
												// null means no match.
												if(this._data.Items[i].VisuMaterial!=null && this._data.Items[i].VisuMaterial.GUID==materialGuid)
													{
													return this._data.Items[i].VisuMaterial;
													}
												}
											return null;
											}

		#region ICopyable<AECMaterialList> Members

		public void					CopyValuesTo			(AECMaterialList 	destination)
											{
											if(destination==null)
												{
												throw new BaseArgumentNullException("destination");
												}

											if(object.ReferenceEquals(destination,this)==true)
												{
												// same collection
												return;
												}

											int count=this.Count;
											// With equal counts the destination keeps its own
											// material instances and only their values are
											// overwritten, element by element at the same index.
											if(count==destination.Count)
												{
												// lists do have same number of elements,
												for(int i=0;i<count;++i)
													{
													// Source items that are not AECMaterial leave the
													// destination item at that index unchanged.
													AECMaterial materialSrc=this._data.Items[i] as AECMaterial;
													if(materialSrc==null)
														{
														continue;
														}
													AECMaterial materialDest=destination[i] as AECMaterial;
													materialSrc.CopyValuesTo(materialDest);
													}

												// we are done
												return;
												}

											// lists do have different elements count, start by clearing destination list 
											destination.Clear();
											for(int i=0;i<count;++i)
												{
												// Items that are not AECMaterial are not copied, so
												// the destination can end up shorter than the
												// source.
												AECMaterial m=this._data.Items[i] as AECMaterial;
												if(m==null)
													{
													continue;
													}
												// and add successively cloned elements, 
												destination.Add(new AECMaterial(m));
												}
											}

		public virtual void			CopyValuesFrom			(AECMaterialList	 	source		)
											{
											if(source==null)
												{
												throw new BaseArgumentNullException("source");
												}
											if(object.ReferenceEquals(source,this)==true)
												{
												return;
												}
												
											// Delegates to the source so both directions share one
											// copy rule, including the in-place path for equal
											// counts.
											source.CopyValuesTo(this);
											}

		#endregion

		#region IAssignableObject Members

		public void					OnAssignedProperties	(params object[] parameters)
											{
											int count=this.Count;
											for(int i=0;i<count;++i)
												{
												AECMaterial material=this._data.Items[i] as AECMaterial;
												if(material==null)
													{
													continue;
													}

												// Passes the same parameters unchanged to every
												// AECMaterial in order; other item types are
												// skipped.
												material.OnAssignedProperties(parameters);
												}
											}

		#endregion

		/// <summary>
		/// Every uniqueness check runs before anything is copied, so a duplicate leaves the list
		/// unchanged. count limits how many items are taken from the start of array. Each item is
		/// checked against the list and against the items before it in the range.
		/// </summary>
		private void				AddRange				(IAECMaterial[]			array,int			count				)
											{
											if(count==0)
												{
												return;
												}
											if(_data.IsUnique==true)
												{
												for(int i=0;i<count;i++)
													{
													CheckUnique(array[i]);
													for(int j=0;j<i;j++)
														if(array[j]==array[i])
															throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
													}
												}
											// Grows to at least the combined count: with 10 items
											// in 16 slots, adding 20 asks for 30, and doubling 16
											// gives 32.
											if(_data.Count+count>_data.Items.Length)
												{
												_data.EnsureCapacity(_data.Count+count);
												}
											// The items go straight after the existing ones; count
											// also stops the copy from reading past the live part
											// of another list's array.
											Array.Copy(array,0,_data.Items,_data.Count,count);
											_data.Count+=count;
											}
		
		private void				CheckUnique				(											)
											{
											IAECMaterial[]		items=_data.Items;
											int					end  =_data.Count-1;
											// Walks from the last item down to index 1; an item
											// whose first match by IndexOf lies before its own
											// index has an earlier duplicate.
											for(int i=end;i>0;--i)
												{
												if(IndexOf(items[i])<i)
													{
													// This path throws InvalidOperationException, while
													// the add, insert and indexer checks throw
													// NotSupportedException.
													throw new InvalidOperationException("Collection cannot contain duplicate elements.");
													}
												}
											}
		
		private void				CheckUnique				(IAECMaterial 			item						)
											{
											if(IndexOf(item)>=0)
												{
												throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
												}
											}
		
		private void				CheckUnique				(IAECMaterial 			item,int			ignoreIndex	)
											{
											// IndexOf returns the first match, so a match at
											// ignoreIndex means the value is only at the slot
											// being replaced.
											int index=IndexOf(item);
											if(index>=0 && index!=ignoreIndex)
												{
												throw new NotSupportedException("Unique collections cannot contain duplicate elements.");
												}
											}
		
		[Serializable]
		[NineRays.Obfuscator.NotObfuscateAttribute]
		private sealed class Data
			{
			[NineRays.Obfuscator.NotObfuscateAttribute]
			public const	int				DefaultCapacity	=16;
			[NineRays.Obfuscator.NotObfuscateAttribute]
			public			IAECMaterial[]	Items			=null;
			[NineRays.Obfuscator.NotObfuscateAttribute]
			public			int				Count			=0;
			[NineRays.Obfuscator.NotObfuscateAttribute]
			public			bool			IsUnique		=false;
			
			public void CheckTargetArray(Array array,int arrayIndex)
				{
				if(array==null)
					{
					throw new BaseArgumentNullException("array");
					}
				if(array.Rank>1)
					{
					throw new ArgumentException("Argument cannot be multidimensional.","array");
					}
				// Copying an empty list to index 0 is accepted even for a zero-length target
				// array.
				if(arrayIndex==0 && this.Count==0)
					{
					return;
					}
				if(arrayIndex<0)
					{
					throw new BaseArgumentOutOfRangeException("arrayIndex",arrayIndex,"Argument cannot be negative.");
					}
				if(arrayIndex>=array.Length)
					{
					throw new ArgumentException("Argument must be less than array length.","arrayIndex");
					}
				// Example: Count 3, array length 5 and arrayIndex 3 leave only 2 free slots, so
				// this throws.
				if(this.Count>array.Length-arrayIndex)
					{
					throw new ArgumentException("Argument section must be large enough for collection.","array");
					}
				}

			public void EnsureCapacity(int minimum)
				{
				int capacity=this.Items.Length;
				// An empty array jumps straight to 16 instead of doubling zero.
				if(capacity==0)
					{
					capacity=DefaultCapacity;
					}
				else
					{
					// Capacity doubling keeps the number of reallocations low.
					capacity<<=1;
					}
				// If doubling is not enough, the exact minimum is used: 16 slots and a request for
				// 40 give 40, not 32.
				if(capacity<minimum)
					{
					capacity=minimum;
					}
				this.SetCapacity(capacity);
				}
			
			public void	SetCapacity(int capacity)
				{
				if(capacity!=this.Items.Length)
					{
					// A zero capacity is replaced by 16 slots, so the array never ends up with
					// length 0 through this path.
					if(capacity==0)
						{
						this.Items=new IAECMaterial[DefaultCapacity];
						}
					else
						{
						IAECMaterial[] newItems=new IAECMaterial[capacity];
						// Copies only the live items; the new tail slots start out null.
						Array.Copy(this.Items,newItems,this.Count);
						this.Items=newItems;
						}
					}
				}
			}

		[Serializable]
		private sealed class Enumerator : IAECMaterialEnumerator, IEnumerator
			{
			private readonly Data	_data;
			private		 int	_endversion;
			private		 int	_index;
			
			internal Enumerator(Data data)
				{
				_data=data;
				// The Count at creation is stored and later compared to detect changes to the
				// list.
				_endversion=data.Count;
				_index=-1;
				}
			
			public IAECMaterial Current {
				get
					{
					// Reading Current before the first MoveNext or after the last item throws.
					if(_index<0 || _index>=_data.Count)
						{
						throw new InvalidOperationException("Enumerator is not on a collection element.");
						}
										
					return _data.Items[_index];
					}
				}
			
			object IEnumerator.Current {
																			get
																						{
																						return this.Current;
																						}
																			}
			
			public bool MoveNext				(									)
											{
											// Throws once Count differs from the stored value, for
											// example after an Add or RemoveAt during iteration.
											if(_endversion!=_data.Count)
												{
												throw new InvalidOperationException("Enumerator invalidated by modification to collection.");
												}
											return (++_index<_endversion);
											}
			
			public void Reset				(									)
											{
											// Resetting stores the current Count again, so the
											// enumerator can be used after the list has changed.
											_endversion=_data.Count;
											_index=-1;
											}
			}

		private sealed class ReadOnlyAECMaterialList : AECMaterialList
			{
			public ReadOnlyAECMaterialList(Data data) : base(data)
				{
				}

			public override int Capacity
				{
				get
					{
					return base.Capacity;
					}
				set
					{
					throw new NotSupportedException("Read-only collections cannot be modified.");
					}
				}
			
			public override bool IsFixedSize
				{
				get
					{
					return true;
					}
				}
			
			public override bool IsReadOnly
				{
				get
					{
					return true;
					}
				}
			
			public override bool IsUnique
				{
				get
					{
					return base.IsUnique;
					}
				set
					{
					throw new NotSupportedException("Read-only collections cannot be modified.");
					}
				}
			
			public override IAECMaterial this[int index]
				{
				get
					{
					return base[index];
					}
				set
					{
					throw new NotSupportedException("Read-only collections cannot be modified.");
					}
				}

			public override int Add							(IAECMaterial			value)
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override void AddRange					(AECMaterialList collection)
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override void AddRange					(IAECMaterial[] array)
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override void Clear						()
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override object Clone					()
											{
											// The base Clone builds an ordinary list with a new
											// array, so the clone is a separate read-only list
											// that no longer follows the original.
											return new ReadOnlyAECMaterialList(((AECMaterialList)base.Clone())._data);
											}

			public override void Insert						(int					index,IAECMaterial		value)
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}

			public override void RemoveAt					(int index)
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override void RemoveRange				(int index,int count)
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override void Reverse					()
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override void Reverse					(int index,int count)
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override void Sort						()
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override void Sort						(IComparer comparer)
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override void Sort						(int index,int count,IComparer comparer)
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			
			public override void TrimToSize					()
											{
											throw new NotSupportedException("Read-only collections cannot be modified.");
											}
			}
		}
	}
