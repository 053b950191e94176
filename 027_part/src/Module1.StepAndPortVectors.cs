/*
 * Helpers for several pointer-based vectors and for cavity geometry. The first group works on a
 * vector of 32-byte COffsetInfo records through three pointer slots (jpm, jpl, jpk) that
 * AllocateCapacity sets to start, used end and capacity end. AssignRange reads and rewrites those
 * slots, using CalculateGrowth and AllocateCapacity when it must reallocate. Many small methods
 * only pass a pointer through, or construct a value in place at a given address. Further helpers
 * index, append to and iterate 24-byte, 64-byte step and 176-byte port vectors. The last group
 * reads a cavity's 13 step slots and its ports to find step ranges, port depths, port centres on
 * the six single-bit faces and a taper offset.
 */
using VelviNex;
using System.Runtime;
using std;

partial class Module1
{
        /// <summary>
        /// Replaces the vector's contents with the records in [_First, _Last). It takes one of
        /// three paths: reallocate when the count exceeds capacity; overwrite every live record and
        /// then construct the rest when the count exceeds the size; otherwise overwrite a prefix
        /// and pass the leftover tail to jpp. Each path leaves the jpl slot pointing one past the
        /// last assigned record.
        /// </summary>
        internal unsafe static void AssignRange(ElementHw* vector, COffsetInfo* _First, COffsetInfo* _Last, forward_iterator_tag tag)
        {
            // Source record count, from OffsetDistance (the element distance) passed through gvb.
            ulong _Count = gvb((ulong)OffsetDistance(_First, _Last));
            jpo((AllocatorBase*)vector);
            ulong _Unused = VectorSize(vector);
            // CalculateGrowth reads the same jpq value as the old capacity, and jpr receives it
            // together with the old block.
            ulong _Unused2 = jpq(vector);
            bool _Reallocate = _Count > _Unused2;
            if (_Reallocate)
            {
                // Counts above kfi go to kff before the old block is touched.
                bool _Tmp2 = _Count > kfi(vector);
                if (_Tmp2)
                {
                    kff();
                }
                ulong _Newcapacity = CalculateGrowth(vector, _Count);
                // A vector that has never allocated has a zero start slot, so there is nothing to
                // release.
                bool _Tmp3 = *(long*)jpm((AllocatorBase*)vector) != 0L;
                if (_Tmp3)
                {
                    // The old block must be handed to jpp and jpr here, because AllocateCapacity
                    // zeroes all three slots before it allocates and would otherwise lose it.
                    jpp(vector, *jpm((AllocatorBase*)vector), *jpl((AllocatorBase*)vector));
                    jpr(jpn((AllocatorBase*)vector), *jpm((AllocatorBase*)vector), _Unused2);
                }
                // After allocation the whole source range is constructed from the new start, and
                // the returned end becomes the used end.
                AllocateCapacity(vector, _Newcapacity);
                *jpl((AllocatorBase*)vector) = CopyOffsetRange(vector, _First, _Last, *jpm((AllocatorBase*)vector));
            }
            else if (_Count > _Unused)
            {
                // Example: size 3, capacity 8, count 5. _Mid is _First + 3, kgw overwrites the 3
                // live records, and CopyOffsetRange constructs the last 2 from the old end,
                // leaving 5.
                COffsetInfo* _Mid = kgv(_First, (long)_Unused);
                kgw(_First, _Mid, *jpm((AllocatorBase*)vector));
                *jpl((AllocatorBase*)vector) = CopyOffsetRange(vector, _Mid, _Last, *jpl((AllocatorBase*)vector));
            }
            else
            {
                // Example: size 5, count 2. _Newlast is start + 64 bytes. kgw overwrites 2
                // records, and jpp gets the 3 records left between _Newlast and the old end. An
                // empty source reaches this branch unless capacity is exceeded, and the vector
                // ends up empty.
                COffsetInfo* _Newlast = (COffsetInfo*)(*(long*)jpm((AllocatorBase*)vector) + (long)(_Count * 32ul));
                kgw(_First, _Last, *jpm((AllocatorBase*)vector));
                jpp(vector, _Newlast, *jpl((AllocatorBase*)vector));
                *jpl((AllocatorBase*)vector) = _Newlast;
            }
            return;
        }

        internal unsafe static void ReleaseAllocatorRange(AllocatorRef* first, AllocatorRef* last, IteratorCategoryTag tag)
        {
            return;
        }

		/// <summary>
		/// Resets the vector to three zero slots and, for a nonzero capacity, allocates that many
		/// 32-byte records. Start and used end then both point at the block, and the capacity end
		/// is start + _Newcapacity * 32 bytes. It returns false only for a zero capacity, which
		/// leaves the slots zero.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		internal unsafe static bool AllocateCapacity(ElementHw* vector, ulong _Newcapacity)
		{
			*(long*)jpm((AllocatorBase*)vector) = 0L;
			*(long*)jpl((AllocatorBase*)vector) = 0L;
			*(long*)jpk((AllocatorBase*)vector) = 0L;
			bool result;
			if (_Newcapacity == 0ul)
			{
				result = false;
			}
			else
			{
				// The size check happens after the slots are zeroed, so a caller that still owns
				// an old block must release it first.
				bool _Tmp0 = _Newcapacity > kfi(vector);
				if (_Tmp0)
				{
					kff();
				}
				*jpm((AllocatorBase*)vector) = AllocateOffsets(jpn((AllocatorBase*)vector), _Newcapacity);
				*(long*)jpl((AllocatorBase*)vector) = *(long*)jpm((AllocatorBase*)vector);
				*(long*)jpk((AllocatorBase*)vector) = *(long*)jpm((AllocatorBase*)vector) + (long)_Newcapacity * 32L;
				result = true;
			}
			return result;
		}

		/// <summary>
		/// Picks a new capacity: the larger of the requested size and 1.5 times the old capacity.
		/// </summary>
		internal unsafe static ulong CalculateGrowth(ElementHw* vector, ulong _Newsize)
		{
			ulong _Oldcapacity = jpq(vector);
			ulong result;
			// If adding half the old capacity would pass kfi, geometric growth is skipped and
			// exactly _Newsize is returned. This keeps the sum from exceeding the limit or
			// overflowing.
			if (_Oldcapacity > kfi(vector) - _Oldcapacity / 2ul)
			{
				result = _Newsize;
			}
			else
			{
				// Example: old capacity 10 gives 15. A request for 12 returns 15, and a request
				// for 20 returns 20. With old capacity 0 or 1 the half is 0, so the request itself
				// wins whenever it is larger.
				ulong _Geometric = _Oldcapacity + _Oldcapacity / 2ul;
				if (_Geometric < _Newsize)
				{
					result = _Newsize;
				}
				else
				{
					result = _Geometric;
				}
			}
			return result;
		}

		internal unsafe static ulong VectorSize(ElementHw* vector)
		{
			// Example: slots 96 bytes apart give 96 >> 5 = 3 records.
			return (ulong)(*(long*)nlm((AllocatorBase*)vector) - *(long*)nln((AllocatorBase*)vector) >> 5);
		}

		/// <summary>
		/// Calls hta on the node and returns value unchanged.
		/// </summary>
		internal unsafe static ValueNode* ResolveValueNode(ValueHashNode* node, ValueNode* value)
		{
			hta((HashNodeBase*)node);
			ValueNode* _Result = value;
			return _Result;
		}

		/// <summary>
		/// Calls htf on the node and returns value unchanged.
		/// </summary>
		internal unsafe static IntOrderNode* ResolveOrderNode(OrderHashNode* node, IntOrderNode* value)
		{
			htf((HashIterBase*)node);
			IntOrderNode* _Result = value;
			return _Result;
		}

		internal unsafe static ulong AllocatorMaxSize(AllocatorRef* allocator)
		{
			// Equals ulong.MaxValue / 32 rounded down (2^59 − 1), so any count up to it,
			// multiplied by the 32-byte record size, fits in 64 bits.
			return 576460752303423487ul;
		}

		internal unsafe static COffsetInfo* AllocateOffsets(AllocatorRef* allocator, ulong _Count)
		{
			// Raw storage for _Count records comes from ijr applied to jni(_Count). The allocator
			// argument is not read.
			return (COffsetInfo*)ijr(jni(_Count));
		}

		/// <summary>
		/// This method and the Forward, Move, Copy, Pass and AddressOf helpers below return their
		/// argument as given. They only mark how a value is handed on.
		/// </summary>
		internal unsafe static ByteVector* UnfancyByteVector(ByteVector* _Ptr)
		{
			ByteVector* _Result = _Ptr;
			return _Result;
		}

		internal unsafe static ElementIb* UnfancyElementIb(ElementIb* _Ptr)
		{
			ElementIb* _Result = _Ptr;
			return _Result;
		}

		internal unsafe static ElementJs* UnfancyElementJs(ElementJs* _Ptr)
		{
			ElementJs* _Result = _Ptr;
			return _Result;
		}

		internal unsafe static ByteVector* ForwardByteVector(ByteVector* _Arg)
		{
			ByteVector* _Result = _Arg;
			return _Result;
		}

		internal unsafe static CSLRatio* ForwardSlRatio(CSLRatio* _Arg)
		{
			CSLRatio* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructSlRatio(AllocatorCslRatio* allocator, CSLRatio* _Ptr, CSLRatio* value)
		{
			hae((CSLRatio*)@new(32ul, (void*)_Ptr), ForwardSlRatio(value));
			return;
		}

		internal unsafe static CManifoldStamping* ForwardManifoldStamping(CManifoldStamping* _Arg)
		{
			CManifoldStamping* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructManifoldStamping(AllocatorManifoldStamping* allocator, CManifoldStamping* _Ptr, CManifoldStamping* value)
		{
			gws((CManifoldStamping*)@new(168ul, (void*)_Ptr), ForwardManifoldStamping(value));
			return;
		}

		internal unsafe static CFaceProperty* ForwardFaceProperty(CFaceProperty* _Arg)
		{
			CFaceProperty* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructFaceProperty(AllocatorFaceProperty* allocator, CFaceProperty* _Ptr, CFaceProperty* value)
		{
			gzv((CFaceProperty*)@new(152ul, (void*)_Ptr), ForwardFaceProperty(value));
			return;
		}

		internal unsafe static DrillList* ForwardDrillList(DrillList* _Arg)
		{
			DrillList* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructDrillList(AllocatorDrillList* allocator, DrillList* _Ptr, DrillList* value)
		{
			khb((DrillList*)@new(88ul, (void*)_Ptr), ForwardDrillList(value));
			return;
		}

		internal unsafe static ElementHw* ForwardElementHw(ElementHw* _Arg)
		{
			ElementHw* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructElementHw(AllocatorHw* allocator, ElementHw* _Ptr, ElementHw* value)
		{
			khf((ElementHw*)@new(24ul, (void*)_Ptr), ForwardElementHw(value));
			return;
		}

		internal unsafe static FootprintNode* ForwardFootprintNode(FootprintNode* _Arg)
		{
			FootprintNode* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructFootprintNode(AllocatorFootprintNode* allocator, FootprintNode* _Ptr, FootprintNode* value)
		{
			khc((FootprintNode*)@new(144ul, (void*)_Ptr), ForwardFootprintNode(value));
			return;
		}

		internal unsafe static CCavity_FP_Index* ForwardCavityFpIndex(CCavity_FP_Index* _Arg)
		{
			CCavity_FP_Index* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructCavityFpIndex(AllocatorCavityFpIndex* allocator, CCavity_FP_Index* _Ptr, CCavity_FP_Index* value)
		{
			khd((CCavity_FP_Index*)@new(24ul, (void*)_Ptr), ForwardCavityFpIndex(value));
			return;
		}

		internal unsafe static CDAG_Matrix* ForwardDagMatrix(CDAG_Matrix* _Arg)
		{
			CDAG_Matrix* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructDagMatrix(AllocatorDagMatrix* allocator, CDAG_Matrix* _Ptr, CDAG_Matrix* value)
		{
			ktn((CDAG_Matrix*)@new(120ul, (void*)_Ptr), ForwardDagMatrix(value));
			return;
		}

		internal unsafe static ElementIb* ForwardElementIb(ElementIb* _Arg)
		{
			ElementIb* _Result = _Arg;
			return _Result;
		}

		internal unsafe static CMachiningInfo* ForwardMachiningInfo(CMachiningInfo* _Arg)
		{
			CMachiningInfo* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructMachiningInfo(AllocatorMachiningInfo* allocator, CMachiningInfo* _Ptr, CMachiningInfo* value)
		{
			gwy((CMachiningInfo*)@new(168ul, (void*)_Ptr), ForwardMachiningInfo(value));
			return;
		}

		internal unsafe static ElementJs* ForwardElementJs(ElementJs* _Arg)
		{
			ElementJs* _Result = _Arg;
			return _Result;
		}

		internal unsafe static DoubleVector* ForwardDoubleVector(DoubleVector* _Arg)
		{
			DoubleVector* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructDoubleVector(AllocatorDy* allocator, DoubleVector* _Ptr, DoubleVector* value)
		{
			hge((DoubleVector*)@new(32ul, (void*)_Ptr), ForwardDoubleVector(value));
			return;
		}

		internal unsafe static void ReleaseOffsetPointerRange(COffsetInfo** first, COffsetInfo** last, IteratorCategoryTag tag)
		{
			return;
		}

		/// <summary>
		/// Element count between two COffsetInfo pointers, taken from khm with a random-access tag.
		/// </summary>
		internal unsafe static long OffsetDistance(COffsetInfo* _First, COffsetInfo* _Last)
		{
			long result;
			random_access_iterator_tag tag = default(random_access_iterator_tag);
			result = khm(_First, _Last, tag);
			return result;
		}

		/// <summary>
		/// Copies [_First, _Last) to _Dest through khn with the allocator from jpn. AssignRange
		/// stores the returned pointer as the new used end.
		/// </summary>
		internal unsafe static COffsetInfo* CopyOffsetRange(ElementHw* vector, COffsetInfo* _First, COffsetInfo* _Last, COffsetInfo* _Dest)
		{
			COffsetInfo* result = khn(_First, _Last, _Dest, jpn((AllocatorBase*)vector));
			return result;
		}

		internal unsafe static ControlBlock* ForwardControlBlock(ControlBlock* _Arg)
		{
			ControlBlock* _Result = _Arg;
			return _Result;
		}

		internal unsafe static ControlBlockOwner* ForwardControlBlockOwner(ControlBlockOwner* _Arg)
		{
			ControlBlockOwner* _Result = _Arg;
			return _Result;
		}

		/// <summary>
		/// Stores the value of hzn into the slot hjx returns.
		/// </summary>
		internal unsafe static void ResetHashNodeHead(HashNodeBase* nodeBase)
		{
			*hjx(nodeBase) = hzn(nodeBase);
		}

		internal unsafe static void ResetHashIterHead(HashIterBase* iterBase)
		{
			*hkd(iterBase) = hzt(iterBase);
		}

		/// <summary>
		/// Returns the target allocator without reading _Al. CopyAllocatorJs does the same.
		/// </summary>
		internal unsafe static AllocatorRef* CopyAllocatorRef(AllocatorRef* allocator, AllocatorRef* _Al)
		{
			return allocator;
		}

		internal unsafe static AllocatorJs* CopyAllocatorJs(AllocatorJs* allocator, AllocatorJs* _Al)
		{
			return allocator;
		}

		internal unsafe static PointerHolderQt* ForwardPointerHolder(PointerHolderQt* _Arg)
		{
			PointerHolderQt* _Result = _Arg;
			return _Result;
		}

		internal unsafe static int* GetHeldInt(PointerHolderQt* _Tuple)
		{
			// Reads the first pointer-sized field of the holder as an int pointer.
			return AddressOfArg(*(int**)_Tuple);
		}

		/// <summary>
		/// Both arguments are addresses of stored pointers. The overload below dereferences them
		/// before subtracting.
		/// </summary>
		internal unsafe static long OffsetPointerDistance(COffsetInfo** _First, COffsetInfo** _Last)
		{
			long result;
			random_access_iterator_tag tag = default(random_access_iterator_tag);
			result = OffsetPointerDistance(_First, _Last, tag);
			return result;
		}

		/// <summary>
		/// Moves the stored pointer by _Off records, with a random-access tag.
		/// </summary>
		internal unsafe static void AdvanceOffsetPointer(COffsetInfo** _Where, long _Off)
		{
			random_access_iterator_tag tag = default(random_access_iterator_tag);
			AdvanceOffsetPointer(_Where, _Off, tag);
		}

		/// <summary>
		/// The forwarded _Val1 result is discarded. Only args and controlBlock reach the base
		/// constructor, and the same pair pointer is returned.
		/// </summary>
		internal unsafe static ValuePair* ConstructValuePair(ValuePair* pair, _One_then_variadic_args_t tag, ValueNode* _Val1, _One_then_variadic_args_t* args, ControlBlock* controlBlock)
		{
			ForwardValueNode(_Val1);
			ConstructValuePairBase((ValuePairBase*)pair, *ForwardVariadicArgs(args), ForwardControlBlock(controlBlock));
			return pair;
		}

		internal unsafe static OrderPair* ConstructOrderPair(OrderPair* pair, _One_then_variadic_args_t tag, IntOrderNode* _Val1, _One_then_variadic_args_t* args, ControlBlockOwner* owner)
		{
			AddressOfPointer(_Val1);
			ConstructOrderPairBase((OrderPairBase*)pair, *ForwardVariadicArgs(args), ForwardControlBlockOwner(owner));
			return pair;
		}

		internal unsafe static AllocatorBase* ConstructAllocatorBase(AllocatorBase* allocatorBase, AllocatorRef* _Al)
		{
			_One_then_variadic_args_t tag = default(_One_then_variadic_args_t);
			ConstructAllocatorBaseCore((AllocatorBaseCore*)allocatorBase, tag, ForwardAllocatorRef(_Al));
			return allocatorBase;
		}

		internal unsafe static Vector24TertiaryBase* ConstructVector24TertiaryBase(Vector24TertiaryBase* vectorBase, AllocatorJs* _Al)
		{
			_One_then_variadic_args_t tag = default(_One_then_variadic_args_t);
			ConstructVector24TertiaryPair((Vector24TertiaryPair*)vectorBase, tag, ForwardAllocatorJs(_Al));
			return vectorBase;
		}

		internal unsafe static long OffsetPointerDistance(COffsetInfo** _First, COffsetInfo** _Last, random_access_iterator_tag tag)
		{
			// Example: stored pointers 64 bytes apart give 2. The arithmetic shift makes a
			// backward pair negative, so -64 gives -2.
			return *(long*)_Last - *(long*)_First >> 5;
		}

		/// <summary>
		/// Returns _Src as is; offset is not applied.
		/// </summary>
		internal unsafe static COffsetInfo* UnwrapOffset(COffsetInfo* _Src, long offset)
		{
			COffsetInfo* _Result = _Src;
			return _Result;
		}

		internal unsafe static void SeekOffsetPointer(COffsetInfo** _It, COffsetInfo* _UIt)
		{
			*_It = _UIt;
		}

		internal unsafe static void AdvanceOffsetPointer(COffsetInfo** _Where, long _Off, random_access_iterator_tag tag)
		{
			*(long*)_Where = *(long*)_Where + _Off * 32L;
		}

		internal unsafe static ValueNode* ForwardValueNode(ValueNode* _Arg)
		{
			ValueNode* _Result = _Arg;
			return _Result;
		}

		internal unsafe static _One_then_variadic_args_t* ForwardVariadicArgs(_One_then_variadic_args_t* _Arg)
		{
			_One_then_variadic_args_t* _Result = _Arg;
			return _Result;
		}

		/// <summary>
		/// Initialises the container part through kin; _Val1 is forwarded but not stored here.
		/// </summary>
		internal unsafe static ValuePairBase* ConstructValuePairBase(ValuePairBase* pairBase, _One_then_variadic_args_t tag, ControlBlock* _Val1)
		{
			ForwardControlBlock(_Val1);
			kin((ValueContainerBase*)pairBase);
			return pairBase;
		}

		internal unsafe static OrderPairBase* ConstructOrderPairBase(OrderPairBase* pairBase, _One_then_variadic_args_t tag, ControlBlockOwner* _Val1)
		{
			ForwardControlBlockOwner(_Val1);
			kio((OrderContainerBase*)pairBase);
			return pairBase;
		}

		internal unsafe static AllocatorRef* ForwardAllocatorRef(AllocatorRef* _Arg)
		{
			AllocatorRef* _Result = _Arg;
			return _Result;
		}

		internal unsafe static AllocatorBaseCore* ConstructAllocatorBaseCore(AllocatorBaseCore* core, _One_then_variadic_args_t tag, AllocatorRef* _Val1)
		{
			ForwardAllocatorRef(_Val1);
			kim((AllocatorValueCore*)core);
			return core;
		}

		internal unsafe static AllocatorJs* ForwardAllocatorJs(AllocatorJs* _Arg)
		{
			AllocatorJs* _Result = _Arg;
			return _Result;
		}

		internal unsafe static Vector24TertiaryPair* ConstructVector24TertiaryPair(Vector24TertiaryPair* pair, _One_then_variadic_args_t tag, AllocatorJs* _Val1)
		{
			ForwardAllocatorJs(_Val1);
			iqg((Vector24TertiaryValue*)pair);
			return pair;
		}

		internal unsafe static COffsetInfo* ForwardOffsetInfo(COffsetInfo* _Arg)
		{
			COffsetInfo* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructOffsetInfo(AllocatorRef* allocator, COffsetInfo* _Ptr, COffsetInfo* value)
		{
			gzy((COffsetInfo*)@new(32ul, (void*)_Ptr), ForwardOffsetInfo(value));
			return;
		}

		/// <summary>
		/// memcmp compares exactly _Count bytes and returns zero, a negative or a positive value by
		/// the first differing byte.
		/// </summary>
		internal unsafe static int CompareBytes(sbyte* _First1, sbyte* _First2, ulong _Count)
		{
			return memcmp((void*)_First1, (void*)_First2, _Count);
		}

		/// <summary>
		/// Finds the first step slot whose depth reaches depthS and the first slot, at or after it,
		/// whose depth reaches depthE. It returns whether a start slot was found. When none is
		/// found, IndexS stays 0 and IndexE is 12.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		internal unsafe static bool FindStepRange(CCavity* cavity, double depthS, double depthE, int* IndexS, int* IndexE)
		{
			double y = 0.0;
			int i;
			bool stp = false;
			bool returnFlag2;
			bool ent2 = false;
			*IndexS = 0;
			// The cavity has 13 step slots, indexed 0 to 12.
			for (i = 0; i < 13; i++)
			{
				// A slot whose gwb value is zero keeps the previous depth y. Before any such slot,
				// y stays 0.0, so a depthS of 0 or less matches slot 0.
				if (gwb(kjz(cavity, i)) != 0.0)
				{
					// Slots 1 to 11 are shifted by the same term GetDepthOffset computes, while
					// slots 0 and 12 use kiw as it is.
					y = ((i <= 0 || i >= 12) ? kiw(kjz(cavity, i)) : (kiw(kjz(cavity, i)) + kiw(kjz(cavity, 0)) - kkf(cavity, 0)));
				}
				if (!stp && y >= depthS)
				{
					*IndexS = i;
					stp = true;
				}
				// Checked in the same pass as the start, so one slot can be both start and end.
				// Example: depths 3, 6, 9 with depthS 5 and depthE 8 give IndexS 1 and IndexE 2.
				if (stp && y >= depthE)
				{
					ent2 = true;
					*IndexE = i;
					break;
				}
			}
			// If depthE is never reached, the range runs to the last slot.
			if (!ent2)
			{
				*IndexE = 12;
			}
			returnFlag2 = stp;
			return returnFlag2;
		}

		/// <summary>
		/// Returns the gwb value of the deepest slot where it is nonzero when kjv exceeds 1,
		/// otherwise slot 0's value. It returns 0.0 if every slot is zero.
		/// </summary>
		internal unsafe static double GetFinalStepDiameter(CCavity* cavity)
		{
			int i;
			double finAngl = 0.0;
			double returnValue2;
			if (kjv(cavity) > 1)
			{
				for (i = 12; i >= 0; i--)
				{
					if (gwb(kjz(cavity, i)) != 0.0)
					{
						finAngl = gwb(kjz(cavity, i));
						break;
					}
				}
			}
			else
			{
				finAngl = gwb(kjz(cavity, 0));
			}
			returnValue2 = finAngl;
			return returnValue2;
		}

		internal unsafe static int GetLastActiveStepIndex(CCavity* cavity)
		{
			int i;
			int returnValue3;
			if (kjv(cavity) > 1)
			{
				// The scan starts at the slot index kiy gives for the last entry (kjv − 1) and
				// walks down. It returns 0 when no nonzero slot is found or kjv is 1 or less.
				for (i = kiy(kju(cavity, kjv(cavity) - 1)); i >= 0; i--)
				{
					if (gwb(kjz(cavity, i)) != 0.0)
					{
						returnValue3 = i;
						return returnValue3;
					}
				}
			}
			returnValue3 = 0;
			return returnValue3;
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		internal unsafe static bool CheckGroove(CCavity* cavity)
		{
			bool chkGrv = false;
			// Exact floating-point comparison, so a value such as 89.9999 gives false.
			if (kix(kjz(cavity, 12)) == 90.0)
			{
				chkGrv = true;
			}
			return chkGrv;
		}

		internal unsafe static double GetDepthOffset(CCavity* cavity)
		{
			// Example: kiw 30 and kkf 28 give an offset of 2.
			double returnValue2 = kiw(kjz(cavity, 0)) - kkf(cavity, 0);
			return returnValue2;
		}

		internal unsafe static ElementJs* ElementAt(Vector24Tertiary* vector, ulong _Pos)
		{
			// Base plus _Pos * 24 bytes. No range check is made, so _Pos must be below the size.
			return (ElementJs*)(*(long*)nem((Vector24TertiaryBase*)vector) + (long)(_Pos * 24ul));
		}

		internal unsafe static void PushBackElement(Vector24Tertiary* vector, ElementJs* _Val)
		{
			EmplaceBackElement(vector, _Val);
		}

		/// <summary>
		/// With room left, the element is constructed at the end. Otherwise kmt receives the
		/// current end pointer and the value.
		/// </summary>
		internal unsafe static void EmplaceBackElement(Vector24Tertiary* vector, ElementJs* _Val)
		{
			if (HasElementCapacity(vector))
			{
				EmplaceBackElementWithCapacity(vector, MoveElementJs(_Val));
			}
			else
			{
				_ = kmt(vector, *nel((Vector24TertiaryBase*)vector), MoveElementJs(_Val));
			}
		}

		internal unsafe static void EmplaceBackElementWithCapacity(Vector24Tertiary* vector, ElementJs* _Val)
		{
			kms(nen((Vector24TertiaryBase*)vector), UnfancyElementJs(*nel((Vector24TertiaryBase*)vector)), MoveElementJs(_Val));
			// Called with an empty range (end, end) before the end pointer advances by one 24-byte
			// element.
			OrphanElementRange(vector, *nel((Vector24TertiaryBase*)vector), *nel((Vector24TertiaryBase*)vector));
			*(long*)nel((Vector24TertiaryBase*)vector) = *(long*)nel((Vector24TertiaryBase*)vector) + 24L;
		}

		internal unsafe static CPort* PortAt(Vector176* vector, ulong _Pos)
		{
			// Each port record is 176 bytes. PortAtConst does the same through nes.
			return (CPort*)(*(long*)hmv((Vector176Base*)vector) + (long)(_Pos * 176ul));
		}

		internal unsafe static CPort* PortAtConst(Vector176* vector, ulong _Pos)
		{
			return (CPort*)(*(long*)nes((Vector176Base*)vector) + (long)(_Pos * 176ul));
		}

		internal unsafe static PortIterator* PortBegin(Vector176* vector, PortIterator* iterator)
		{
			// The iterator holds the first port pointer and, for its base, the container address
			// from nio.
			InitPortIterator(iterator, *nes((Vector176Base*)vector), (_Container_base0*)AddressOfPortVector(nio((Vector176Base*)vector)));
			PortIterator* _Result = iterator;
			return _Result;
		}

		internal unsafe static CStep* StepAt(Vector64* vector, ulong _Pos)
		{
			// Each step record is 64 bytes; StepAtConst reads the base through nev.
			return (CStep*)(*(long*)hnb((Vector64Base*)vector) + (long)(_Pos * 64ul));
		}

		internal unsafe static CStep* StepAtConst(Vector64* vector, ulong _Pos)
		{
			return (CStep*)(*(long*)nev((Vector64Base*)vector) + (long)(_Pos * 64ul));
		}

		internal unsafe static StepIterator* StepBegin(Vector64* vector, StepIterator* iterator)
		{
			InitStepIterator(iterator, *nev((Vector64Base*)vector), (_Container_base0*)AddressOfStepVector(nir((Vector64Base*)vector)));
			StepIterator* _Result = iterator;
			return _Result;
		}

		internal unsafe static StepIterator* InsertStep(Vector64* vector, StepIterator* iterator, StepConstIterator _Where, CStep* _Val)
		{
			// kmy fills iterator; the same iterator pointer is returned.
			kmy(vector, iterator, _Where, _Val);
			StepIterator* _Result = iterator;
			return _Result;
		}

		internal unsafe static void PushBackStep(Vector64* vector, CStep* _Val)
		{
			EmplaceBackStep(vector, _Val);
		}

		internal unsafe static void EmplaceBackStep(Vector64* vector, CStep* _Val)
		{
			// Same shape as EmplaceBackElement, for 64-byte steps, with knb taking the
			// full-capacity case.
			if (HasStepCapacity(vector))
			{
				EmplaceBackStepWithCapacity(vector, MoveStep(_Val));
			}
			else
			{
				_ = knb(vector, *neu((Vector64Base*)vector), MoveStep(_Val));
			}
		}

		internal unsafe static void EmplaceBackStepWithCapacity(Vector64* vector, CStep* _Val)
		{
			// Constructs at the current end, then advances that end by 64 bytes.
			ConstructStepMoved(nex((Vector64Base*)vector), igd(*neu((Vector64Base*)vector)), MoveStep(_Val));
			OrphanStepRange(vector, *neu((Vector64Base*)vector), *neu((Vector64Base*)vector));
			*(long*)neu((Vector64Base*)vector) = *(long*)neu((Vector64Base*)vector) + 64L;
		}

		internal unsafe static void OrphanElementRange(Vector24Tertiary* vector, ElementJs* first, ElementJs* last)
		{
			return;
		}

		/// <summary>
		/// True when the pointers read through nih and hmg differ. EmplaceBackElement takes this as
		/// room for one more element. HasStepCapacity does the same with hwb and hna.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		internal unsafe static bool HasElementCapacity(Vector24Tertiary* vector)
		{
			int _Tmp0;
			if (*(long*)nih((Vector24TertiaryBase*)vector) != *(long*)hmg((Vector24TertiaryBase*)vector))
			{
				_Tmp0 = 1;
			}
			else
			{
				_Tmp0 = 0;
			}
			return _Tmp0 != 0;
		}

		internal unsafe static PortIterator* AdvancePortIterator(PortIterator* iterator, long _Off)
		{
			AdvancePortConstIterator((PortConstIterator*)iterator, _Off);
			PortIterator* _Result = iterator;
			return _Result;
		}

		internal unsafe static PortIterator* InitPortIterator(PortIterator* iterator, CPort* _Parg, _Container_base0* _Pvector)
		{
			InitPortConstIterator((PortConstIterator*)iterator, _Parg, _Pvector);
			return iterator;
		}

		internal unsafe static StepIterator* AdvanceStepIterator(StepIterator* iterator, long _Off)
		{
			AdvanceStepConstIterator((StepConstIterator*)iterator, _Off);
			StepIterator* _Result = iterator;
			return _Result;
		}

		internal unsafe static StepIterator* InitStepIterator(StepIterator* iterator, CStep* _Parg, _Container_base0* _Pvector)
		{
			InitStepConstIterator((StepConstIterator*)iterator, _Parg, _Pvector);
			return iterator;
		}

		internal unsafe static void OrphanStepRange(Vector64* vector, CStep* first, CStep* last)
		{
			return;
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		internal unsafe static bool HasStepCapacity(Vector64* vector)
		{
			int _Tmp0;
			if (*(long*)hwb((Vector64Base*)vector) != *(long*)hna((Vector64Base*)vector))
			{
				_Tmp0 = 1;
			}
			else
			{
				_Tmp0 = 0;
			}
			return _Tmp0 != 0;
		}

		internal unsafe static PortConstIterator* AdvancePortConstIterator(PortConstIterator* iterator, long _Off)
		{
			// VerifyPortOffset returns without checking, so any offset is applied. Example: _Off 2
			// moves 352 bytes.
			VerifyPortOffset(iterator, _Off);
			*(long*)iterator = *(long*)iterator + _Off * 176L;
			PortConstIterator* _Result = iterator;
			return _Result;
		}

		internal unsafe static PortConstIterator* InitPortConstIterator(PortConstIterator* iterator, CPort* _Parg, _Container_base0* _Pvector)
		{
			*(long*)iterator = (long)_Parg;
			gut((_Iterator_base0*)iterator, (void*)_Pvector);
			return iterator;
		}

		internal unsafe static StepConstIterator* AdvanceStepConstIterator(StepConstIterator* iterator, long _Off)
		{
			// Same as the port version, with 64-byte steps.
			VerifyStepOffset(iterator, _Off);
			*(long*)iterator = *(long*)iterator + _Off * 64L;
			StepConstIterator* _Result = iterator;
			return _Result;
		}

		internal unsafe static StepConstIterator* InitStepConstIterator(StepConstIterator* iterator, CStep* _Parg, _Container_base0* _Pvector)
		{
			*(long*)iterator = (long)_Parg;
			gut((_Iterator_base0*)iterator, (void*)_Pvector);
			return iterator;
		}

		internal unsafe static void VerifyPortOffset(PortConstIterator* iterator, long _Off)
		{
			return;
		}

		internal unsafe static void VerifyStepOffset(StepConstIterator* iterator, long _Off)
		{
			return;
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		internal unsafe static bool StringEquals(DoubleVector* _Left, sbyte* _Right)
		{
			bool _Result = knj(_Left, _Right);
			return _Result;
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		internal unsafe static bool StringNotEquals(DoubleVector* _Left, sbyte* _Right)
		{
			int _Tmp0;
			if (!StringEquals(_Left, _Right))
			{
				_Tmp0 = 1;
			}
			else
			{
				_Tmp0 = 0;
			}
			bool _Result = _Tmp0 != 0;
			return _Result;
		}

		internal unsafe static ElementJs* MoveElementJs(ElementJs* _Arg)
		{
			ElementJs* _Result = _Arg;
			return _Result;
		}

		internal unsafe static PortVectorValue* AddressOfPortVector(PortVectorValue* _Val)
		{
			PortVectorValue* _Result = _Val;
			return _Result;
		}

		internal unsafe static StepVectorValue* AddressOfStepVector(StepVectorValue* _Val)
		{
			StepVectorValue* _Result = _Val;
			return _Result;
		}

		internal unsafe static CStep* MoveStep(CStep* _Arg)
		{
			CStep* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructStepMoved(StepAllocator* allocator, CStep* _Ptr, CStep* value)
		{
			// Both this and ConstructStepCopied pass the source through identity helpers to gvx.
			// The two differ only in name.
			gvx((CStep*)@new(64ul, (void*)_Ptr), MoveStep(value));
			return;
		}

		internal unsafe static ElementJs* CopyElementRange(Vector24Tertiary* vector, ElementJs* _First, ElementJs* _Last, ElementJs* _Dest)
		{
			ElementJs* _Result = knt(_First, _Last, _Dest, nen((Vector24TertiaryBase*)vector));
			return _Result;
		}

		internal unsafe static StepIterator* MakeStepIterator(Vector64Base* vectorBase, StepIterator* iterator, CStep* _Ptr)
		{
			InitStepIterator(iterator, _Ptr, (_Container_base0*)AddressOfStepVector(nkr((StepVectorPair*)vectorBase)));
			StepIterator* _Result = iterator;
			return _Result;
		}

		internal unsafe static CStep* CopyStepRange(Vector64* vector, CStep* _First, CStep* _Last, CStep* _Dest)
		{
			CStep* _Result = knu(_First, _Last, _Dest, nex((Vector64Base*)vector));
			return _Result;
		}

		internal unsafe static void MoveElementRange(Vector24Tertiary* vector, ElementJs* _First, ElementJs* _Last, ElementJs* _Dest, CopyCategoryTag tag)
		{
			// Same call as CopyElementRange; the tag is ignored and the end pointer is discarded.
			_ = knt(_First, _Last, _Dest, nen((Vector24TertiaryBase*)vector));
		}

		internal unsafe static void MoveStepRange(Vector64* vector, CStep* _First, CStep* _Last, CStep* _Dest, IteratorCategoryTag tag)
		{
			jag(_First, _Last, _Dest, nex((Vector64Base*)vector));
		}

		internal unsafe static CStep* ForwardStep(CStep* _Arg)
		{
			CStep* _Result = _Arg;
			return _Result;
		}

		internal unsafe static void ConstructStepCopied(StepAllocator* allocator, CStep* _Ptr, CStep* value)
		{
			gvx((CStep*)@new(64ul, (void*)_Ptr), CopyStep(value));
			return;
		}

		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		internal unsafe static bool TraitsEqual(sbyte* _Left, ulong _Left_size, sbyte* _Right, ulong _Right_size)
		{
			int _Tmp0;
			// The size test comes first, so memcmp never reads past the shorter buffer. Example:
			// lengths 2 and 3 give false without comparing.
			if (_Left_size == _Right_size && CompareBytes(_Left, _Right, _Left_size) == 0)
			{
				_Tmp0 = 1;
			}
			else
			{
				_Tmp0 = 0;
			}
			return _Tmp0 != 0;
		}

		internal unsafe static CPort* ForwardPort(CPort* _Arg)
		{
			CPort* _Result = _Arg;
			return _Result;
		}

		internal unsafe static CStep* CopyStep(CStep* _Arg)
		{
			CStep* _Result = _Arg;
			return _Result;
		}

		internal unsafe static ElementJs* CopyElementJs(ElementJs* _Arg)
		{
			ElementJs* _Result = _Arg;
			return _Result;
		}

		internal unsafe static ElementJs* PassElementJs(ElementJs* _Arg)
		{
			ElementJs* _Result = _Arg;
			return _Result;
		}

		internal unsafe static CEC_GeometricCalculator* CopyGeometricCalculator(CEC_GeometricCalculator* calculator, CEC_GeometricCalculator* source)
		{
			// Returns the target without reading source.
			return calculator;
		}

		/// <summary>
		/// Accepts only the single-bit face codes 1, 2, 4, 8, 16 and 32. Combined or other values
		/// such as 0 or 3 give false.
		/// </summary>
		[return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.U1)]
		internal unsafe static bool IsValidFace(CCavityPoints* points, int FaceIndex)
		{
			bool stat = false;
			switch (FaceIndex)
			{
			case 1:
			case 2:
			case 4:
			case 8:
			case 16:
			case 32:
				break;
			default:
				return stat;
			}
			stat = true;
			return stat;
		}

		internal unsafe static double GetPortStartDepth(CCavityPoints* points, CCavity* cav, int portNo)
		{
			double portDepth = 0.0;
			// The kjh value plus the depth offset, minus half the port's kjg value (reported as
			// PortDia). Example: kjh 20, offset 2, kjg 6 give 19.
			portDepth = kjh(kjx(cav, portNo)) + GetDepthOffset(cav) - kjg(kjx(cav, portNo)) / 2.0;
			return portDepth;
		}

		internal unsafe static double GetPortEndDepth(CCavityPoints* points, CCavity* cav, int portNo)
		{
			double portDepth = 0.0;
			// Port 1 ends half a unit past the kiw depth of step slot 12. Other ports end half a
			// diameter past their centre, so the example above ends at 25.
			if (portNo == 1)
			{
				portDepth = kiw(kjz(cav, 12)) + 0.5;
			}
			else
			{
				portDepth = kjh(kjx(cav, portNo)) + GetDepthOffset(cav) + kjg(kjx(cav, portNo)) / 2.0;
			}
			return portDepth;
		}

		/// <summary>
		/// Fills the port's start depth, its diameter, the step slots spanning it and those slots'
		/// radii. For ports other than 1, start plus diameter equals GetPortEndDepth.
		/// </summary>
		internal unsafe static void GetPortStepInfo(CCavityPoints* points, CCavity* cav, int PortNo, double* SPortDepth, double* PortDia, int* StepIndex1, int* StepIndex2, double* stepRadius1, double* stepRadius2)
		{
			*SPortDepth = GetPortStartDepth(points, cav, PortNo);
			*PortDia = kjg(kjx(cav, PortNo));
			bool stat = FindStepRange(cav, *SPortDepth, *SPortDepth + *PortDia, StepIndex1, StepIndex2);
			// When no slot reaches the start depth, both indexes fall back to the last slot 12.
			if (!stat)
			{
				*StepIndex1 = 12;
				*StepIndex2 = 12;
			}
			*stepRadius1 = gwb(kjz(cav, *StepIndex1)) / 2.0;
			*stepRadius2 = gwb(kjz(cav, *StepIndex2)) / 2.0;
			return;
		}

		/// <summary>
		/// Builds a 2D point from absolute component differences between B and A. The source face
		/// picks the two components, leaving out the one GetPortCenter3D moves along for that face.
		/// The destination face sets their order. Any other source code leaves the point unchanged.
		/// </summary>
		internal unsafe static void GetPortCenter2D(CCavityPoints* points, int sourceFaceindex, int destFaceindex, CPoint3D* A, CPoint3D* B, CPoint2D* portCenPoint2D)
		{
			switch (sourceFaceindex)
			{
			// Faces 1 and 4 move along lwl, so lwn and lwj are used. Destinations 8 and 16 put lwj
			// first.
			case 1:
			case 4:
				switch (destFaceindex)
				{
				default:
					lwe(portCenPoint2D, fabs(lwn(B) - lwn(A)), fabs(lwj(B) - lwj(A)));
					return;
				case 8:
				case 16:
					lwe(portCenPoint2D, fabs(lwj(B) - lwj(A)), fabs(lwn(B) - lwn(A)));
					return;
				}
			// Faces 2 and 32 move along lwn, so lwl and lwj are used.
			case 2:
			case 32:
				switch (destFaceindex)
				{
				default:
					lwe(portCenPoint2D, fabs(lwl(B) - lwl(A)), fabs(lwj(B) - lwj(A)));
					return;
				case 8:
				case 16:
					lwe(portCenPoint2D, fabs(lwj(B) - lwj(A)), fabs(lwl(B) - lwl(A)));
					return;
				}
			// Faces 8 and 16 move along lwj, so lwl and lwn are used. Destinations 2 and 32 put
			// lwn first.
			case 8:
			case 16:
				switch (destFaceindex)
				{
				default:
					lwe(portCenPoint2D, fabs(lwl(B) - lwl(A)), fabs(lwn(B) - lwn(A)));
					return;
				case 2:
				case 32:
					lwe(portCenPoint2D, fabs(lwn(B) - lwn(A)), fabs(lwl(B) - lwl(A)));
					return;
				}
			}
		}

		/// <summary>
		/// Offsets cenPoint by portDepth along one component, chosen by the face: 1 subtracts from
		/// lwl and 4 adds, 2 subtracts from lwn and 32 adds, 8 adds to lwj and 16 subtracts. Other
		/// codes leave the output untouched.
		/// </summary>
		internal unsafe static void GetPortCenter3D(CCavityPoints* points, int destFaceindex, double portDepth, CPoint3D* cenPoint, CPoint3D* portCenPoint3D)
		{
			switch (destFaceindex)
			{
			case 1:
				lwq(portCenPoint3D, lwj(cenPoint), lwl(cenPoint) - portDepth, lwn(cenPoint));
				break;
			case 2:
				lwq(portCenPoint3D, lwj(cenPoint), lwl(cenPoint), lwn(cenPoint) - portDepth);
				break;
			case 4:
				lwq(portCenPoint3D, lwj(cenPoint), lwl(cenPoint) + portDepth, lwn(cenPoint));
				break;
			case 8:
				lwq(portCenPoint3D, lwj(cenPoint) + portDepth, lwl(cenPoint), lwn(cenPoint));
				break;
			case 16:
				lwq(portCenPoint3D, lwj(cenPoint) - portDepth, lwl(cenPoint), lwn(cenPoint));
				break;
			case 32:
				lwq(portCenPoint3D, lwj(cenPoint), lwl(cenPoint), lwn(cenPoint) + portDepth);
				break;
			}
		}

		/// <summary>
		/// Works out to (Depth − portDepth) · tan(Beta) + stepRadius, with Beta in radians.
		/// Example: Depth 12, portDepth 10, Beta π/4 (tan 1) and radius 3 give 5.
		/// </summary>
		internal unsafe static double CalculateTaperOffset(CCavityPoints* points, double Depth, double Beta, double portDepth, double stepRadius)
		{
			double returnVal = portDepth * tan(Beta) - stepRadius;
			return Depth * tan(Beta) - returnVal;
		}
}
