/*
 * Helpers for typed native arrays, trees and vectors reached through raw pointers. Count and
 * distance helpers turn a pair of element pointers into a count by dividing their byte gap by the
 * element's stride. Copy helpers pass a source range, a destination and a value taken from the
 * owning vector's base to an uninitialized-copy routine. The two range-assign routines rebuild an
 * int or connecting-port vector from a source range, using the reserve, growth and size helpers
 * that read and write the vector's head, last and end slots. Delete helpers run a destructor and
 * free the block only when bit 0 of their flags is set, and the byte-size helpers saturate instead
 * of wrapping.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

partial class Module1
{
    /// <summary>
    /// Copies [_First, _Last) into uninitialized storage at _Dest and returns whatever
    /// UninitializedCopyCavityIndices returns. The vector is never written here. It is cast to its
    /// base only so GetSetEndNode can produce the fourth argument of the copy. Every other
    /// Copy*Range method in this family follows the same shape, differing only in element type and
    /// in the base accessor used.
    /// </summary>
    internal static unsafe CCavity_FP_Index* CopyCavityIndexRange(std.Vector24Secondary* vector, CCavity_FP_Index* _First, CCavity_FP_Index* _Last, CCavity_FP_Index* _Dest)
    {
        CCavity_FP_Index* result;
        result = UninitializedCopyCavityIndices(_First, _Last, _Dest, GetSetEndNode((std.Vector24SecondaryBase*)(vector)));
        return result;
    }

    internal static unsafe void ClearMatrixRange(CDAG_Matrix** first, CDAG_Matrix** last, std.IteratorCategoryTag tag)
    {
    }

    /// <summary>
    /// The tag local is never assigned. It exists only so the call resolves to the random-access
    /// overload of MeasureMatrixRange, which does all the counting over [_First, _Last). The other
    /// Count*Range methods are built the same way.
    /// </summary>
    internal static unsafe long CountMatrixRange(CDAG_Matrix* _First, CDAG_Matrix* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureMatrixRange(_First, _Last, tag);
        return count;
    }

    /// <summary>
    /// The 120-byte vector variant. It casts to its base so GetMapEndNode supplies the copy's last
    /// argument, and it returns UninitializedCopyMatrices' result unchanged.
    /// </summary>
    internal static unsafe CDAG_Matrix* CopyMatrixRange(std.Vector120* vector, CDAG_Matrix* _First, CDAG_Matrix* _Last, CDAG_Matrix* _Dest)
    {
        CDAG_Matrix* result;
        result = UninitializedCopyMatrices(_First, _Last, _Dest, GetMapEndNode((std.Vector120Base*)(vector)));
        return result;
    }

    internal static unsafe void ClearBufferRange(std.ElementIb** first, std.ElementIb** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountBufferRange(std.ElementIb* _First, std.ElementIb* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureBufferRange(_First, _Last, tag);
        return count;
    }

    /// <summary>
    /// The buffer elements here go through the 8-byte vector's base, and GetListEndNode supplies
    /// the copy's final argument.
    /// </summary>
    internal static unsafe std.ElementIb* CopyBufferRange(std.Vector8* vector, std.ElementIb* _First, std.ElementIb* _Last, std.ElementIb* _Dest)
    {
        std.ElementIb* result;
        result = UninitializedCopyBuffers(_First, _Last, _Dest, GetListEndNode((std.Vector8Base*)(vector)));
        return result;
    }

    internal static unsafe void ClearNodeRange(CDAG_Node** first, CDAG_Node** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountNodeRange(CDAG_Node* _First, CDAG_Node* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureNodeRange(_First, _Last, tag);
        return count;
    }

    /// <summary>
    /// Node ranges use GetMapNodeEndSlot on the 40-byte vector's base as the extra copy argument.
    /// </summary>
    internal static unsafe CDAG_Node* CopyNodeRange(std.Vector40* vector, CDAG_Node* _First, CDAG_Node* _Last, CDAG_Node* _Dest)
    {
        CDAG_Node* result;
        result = UninitializedCopyNodes(_First, _Last, _Dest, GetMapNodeEndSlot((std.Vector40Base*)(vector)));
        return result;
    }

    internal static unsafe void ClearFootPrintRange(CFootPrint** first, CFootPrint** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountFootPrintRange(CFootPrint* _First, CFootPrint* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureFootPrintRange(_First, _Last, tag);
        return count;
    }

    /// <summary>
    /// Footprints go through FootPrintAllocatorProxy, not an end-node accessor, to obtain the last
    /// argument of UninitializedCopyFootPrints.
    /// </summary>
    internal static unsafe CFootPrint* CopyFootPrintRange(std.Vector1408* vector, CFootPrint* _First, CFootPrint* _Last, CFootPrint* _Dest)
    {
        CFootPrint* result;
        result = UninitializedCopyFootPrints(_First, _Last, _Dest, FootPrintAllocatorProxy((std.Vector1408Base*)(vector)));
        return result;
    }

    internal static unsafe void ClearCavityRange(CCavity** first, CCavity** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountCavityRange(CCavity* _First, CCavity* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureCavityRange(_First, _Last, tag);
        return count;
    }

    internal static unsafe CCavity* CopyCavityRange(std.Vector1416* vector, CCavity* _First, CCavity* _Last, CCavity* _Dest)
    {
        CCavity* result;
        result = UninitializedCopyCavities(_First, _Last, _Dest, CavityAllocatorProxy((std.Vector1416Base*)(vector)));
        return result;
    }

    internal static unsafe void ClearPoint2DRange(CPoint2D** first, CPoint2D** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountPoint2DRange(CPoint2D* _First, CPoint2D* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasurePoint2DRange(_First, _Last, tag);
        return count;
    }

    /// <summary>
    /// Both iterators are passed by address and dereferenced first. The byte gap between the two
    /// CPoint2D pointers is divided by 24, this type's stride, so pointers 72 bytes apart give 3.
    /// If _Last lies before _First the result is negative, and a gap that is not a multiple of 24
    /// is truncated toward zero.
    /// </summary>
    internal static unsafe long DistancePoint2DIterators(CPoint2D** _First, CPoint2D** _Last, std.random_access_iterator_tag tag)
    {
        long count;
        count = (long)(((long)(*_Last) - (long)(*_First)) / 24);
        return count;
    }

    internal static unsafe CPoint2D* OffsetPoint2DIterator(CPoint2D* _Src, long offset)
    {
        CPoint2D* result;
        result = (_Src);
        return result;
    }

    /// <summary>
    /// Returns the parameter pointer as given. The tag argument plays no part in the result.
    /// </summary>
    internal static unsafe std._Unused_parameter* ForwardUnusedParameter(std._Unused_parameter* parameter, std.CopyTraitTag* tag)
    {
        return parameter;
    }

    /// <summary>
    /// Stores the plain pointer _UIt into the iterator slot that _It points at, so the caller's
    /// iterator now refers to the same element.
    /// </summary>
    internal static unsafe void AssignPoint2DIterator(CPoint2D** _It, CPoint2D* _UIt)
    {
        *_It = (_UIt);
    }

    internal static unsafe void ClearMachiningInfoRange(CMachiningInfo** first, CMachiningInfo** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountMachiningInfoRange(CMachiningInfo* _First, CMachiningInfo* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureMachiningInfoRange(_First, _Last, tag);
        return count;
    }

    /// <summary>
    /// Machining-info ranges take the copy's extra argument from GetPortEndNode on the secondary
    /// 168-byte vector base.
    /// </summary>
    internal static unsafe CMachiningInfo* CopyMachiningInfoRange(std.Vector168Secondary* vector, CMachiningInfo* _First, CMachiningInfo* _Last, CMachiningInfo* _Dest)
    {
        CMachiningInfo* result;
        result = UninitializedCopyMachiningInfos(_First, _Last, _Dest, GetPortEndNode((std.Vector168SecondaryBase*)(vector)));
        return result;
    }

    internal static unsafe void ClearStoredRange(std.ElementJs** first, std.ElementJs** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountStoredRange(std.ElementJs* _First, std.ElementJs* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureStoredRange(_First, _Last, tag);
        return count;
    }

    internal static unsafe std.ElementJs* CopyStoredRange(std.Vector24Tertiary* vector, std.ElementJs* _First, std.ElementJs* _Last, std.ElementJs* _Dest)
    {
        std.ElementJs* result;
        result = UninitializedCopyStored(_First, _Last, _Dest, GetEdgeEndNode((std.Vector24TertiaryBase*)(vector)));
        return result;
    }

    internal static unsafe void ClearEnvelopEntityRange(CEnvelopEntity** first, CEnvelopEntity** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountEnvelopEntityRange(CEnvelopEntity* _First, CEnvelopEntity* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureEnvelopEntityRange(_First, _Last, tag);
        return count;
    }

    /// <summary>
    /// Envelope entities take the extra copy argument from EnvelopeAllocatorProxy on the 104-byte
    /// vector base.
    /// </summary>
    internal static unsafe CEnvelopEntity* CopyEnvelopEntityRange(std.Vector104* vector, CEnvelopEntity* _First, CEnvelopEntity* _Last, CEnvelopEntity* _Dest)
    {
        CEnvelopEntity* result;
        result = UninitializedCopyEnvelopEntities(_First, _Last, _Dest, EnvelopeAllocatorProxy((std.Vector104Base*)(vector)));
        return result;
    }

    internal static unsafe void ClearPortRange(CPort** first, CPort** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountPortRange(CPort* _First, CPort* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasurePortRange(_First, _Last, tag);
        return count;
    }

    internal static unsafe CPort* CopyPortRange(std.Vector176* vector, CPort* _First, CPort* _Last, CPort* _Dest)
    {
        CPort* result;
        result = UninitializedCopyPorts(_First, _Last, _Dest, PortAllocatorProxy((std.Vector176Base*)(vector)));
        return result;
    }

    internal static unsafe void ClearStepRange(CStep** first, CStep** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountStepRange(CStep* _First, CStep* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureStepRange(_First, _Last, tag);
        return count;
    }

    internal static unsafe CStep* CopyStepRange(std.Vector64* vector, CStep* _First, CStep* _Last, CStep* _Dest)
    {
        CStep* result;
        result = UninitializedCopySteps(_First, _Last, _Dest, StepAllocatorProxy((std.Vector64Base*)(vector)));
        return result;
    }

    internal static unsafe void ClearDistanceConstraintRange(CDistanceConstraintWithCavity** first, CDistanceConstraintWithCavity** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountDistanceConstraintRange(CDistanceConstraintWithCavity* _First, CDistanceConstraintWithCavity* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureDistanceConstraintRange(_First, _Last, tag);
        return count;
    }

    internal static unsafe CDistanceConstraintWithCavity* CopyDistanceConstraintRange(std.Vector56* vector, CDistanceConstraintWithCavity* _First, CDistanceConstraintWithCavity* _Last, CDistanceConstraintWithCavity* _Dest)
    {
        CDistanceConstraintWithCavity* result;
        result = UninitializedCopyDistanceConstraints(_First, _Last, _Dest, ConstraintAllocatorProxy((std.Vector56Base*)(vector)));
        return result;
    }

    internal static unsafe void ClearSegmentRange(std.DoubleVector** first, std.DoubleVector** last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe long CountSegmentRange(std.DoubleVector* _First, std.DoubleVector* _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = MeasureSegmentRange(_First, _Last, tag);
        return count;
    }

    internal static unsafe std.DoubleVector* CopySegmentRange(std.Vector32* vector, std.DoubleVector* _First, std.DoubleVector* _Last, std.DoubleVector* _Dest)
    {
        std.DoubleVector* result;
        result = UninitializedCopySegments(_First, _Last, _Dest, GetDyEndNode((std.Vector32Base*)(vector)));
        return result;
    }

    /// <summary>
    /// Copies a whole map tree. The tree is cast to its node base and handed to CopyMapTree
    /// together with the allocator _Val. copyTag and tag only select this overload and are not
    /// read. The other Construct*Copy methods below do the same for set, int, byte, hash, queue and
    /// list structures, each calling its own node-copy routine.
    /// </summary>
    internal static unsafe std.MapTreeNode* ConstructPgCopy(std.MapTree* tree, std.FramePointAllocator* _Val, std.MapTree._Copy_tag copyTag, std.IteratorCategoryTag tag)
    {
        std.MapTreeNode* result;
        result = CopyMapTree((std.MapNodeBase*)(tree), _Val);
        return result;
    }

    internal static unsafe std.SetTreeNode* ConstructPiCopy(std.SetTree* tree, std.PointAllocator* _Val, std.SetTree._Copy_tag copyTag, std.IteratorCategoryTag tag)
    {
        std.SetTreeNode* result;
        result = CopySetTree((std.SetNodeBase*)(tree), _Val);
        return result;
    }

    internal static unsafe std.TreeNodeLink* ConstructOoCopy(std.IntTree* tree, std.IntAllocator* _Val, std.IntTree._Copy_tag copyTag, std.IteratorCategoryTag tag)
    {
        std.TreeNodeLink* result;
        result = CopyTreeNodes((std.TreeNodeBase*)(tree), _Val);
        return result;
    }

    internal static unsafe std.TreeIterLink* ConstructOqCopy(std.ByteTree* tree, std.ByteAllocator* _Val, std.ByteTree._Copy_tag copyTag, std.IteratorCategoryTag tag)
    {
        std.TreeIterLink* result;
        result = CopyTreeIterNodes((std.TreeIterBase*)(tree), _Val);
        return result;
    }

    internal static unsafe std.HashNodeLink* ConstructOtCopy(std.IuRefSource* source, std.HashAllocator* _Val, std.IuRefSource._Copy_tag copyTag, std.IteratorCategoryTag tag)
    {
        std.HashNodeLink* result;
        result = CopyHashNodes((std.HashNodeBase*)(source), _Val);
        return result;
    }

    internal static unsafe std.HashIterLink* ConstructOvCopy(std.IxRefSource* source, std.HashIterAllocator* _Val, std.IxRefSource._Copy_tag copyTag, std.IteratorCategoryTag tag)
    {
        std.HashIterLink* result;
        result = CopyHashIterNodes((std.HashIterBase*)(source), _Val);
        return result;
    }

    internal static unsafe std.QueueNodeLink* ConstructJaCopy(std.NodeQueue* queue, std.NodeAllocator* _Val, std.NodeQueue._Copy_tag copyTag, std.IteratorCategoryTag tag)
    {
        std.QueueNodeLink* result;
        result = CopyQueueNodes((std.QueueNodeBase*)(queue), _Val);
        return result;
    }

    internal static unsafe std.ListIterLink* ConstructJeCopy(std.IndexList* list, std.IndexAllocator* _Val, std.IndexList._Copy_tag copyTag, std.IteratorCategoryTag tag)
    {
        std.ListIterLink* result;
        result = CopyListNodes((std.ListIterBase*)(list), _Val);
        return result;
    }

    /// <summary>
    /// Passes flags 0, so DeleteEnvelopEntity runs the destructor but skips freeing the 104-byte
    /// block. The storage stays with whoever allocated it, and the allocator argument is not
    /// consulted.
    /// </summary>
    internal static unsafe void DestroyEnvelopEntity(std.EnvelopAllocator* allocator, CEnvelopEntity* _Ptr)
    {
        DeleteEnvelopEntity(_Ptr, 0);
    }

    internal static unsafe CSLRatio* ForwardSLRatioPointer(CSLRatio* _Ptr)
    {
        CSLRatio* result;
        result = (_Ptr);
        return result;
    }

    internal static unsafe CManifoldStamping* ForwardManifoldStampingPointer(CManifoldStamping* _Ptr)
    {
        CManifoldStamping* result;
        result = (_Ptr);
        return result;
    }

    internal static unsafe CFaceProperty* ForwardFacePropertyPointer(CFaceProperty* _Ptr)
    {
        CFaceProperty* result;
        result = (_Ptr);
        return result;
    }

    internal static unsafe DrillList* ForwardDrillListPointer(DrillList* _Ptr)
    {
        DrillList* result;
        result = (_Ptr);
        return result;
    }

    /// <summary>
    /// Destroys a DrillList in place: DeleteDrillList runs the destructor but, with flags 0, does
    /// not free the 88 bytes.
    /// </summary>
    internal static unsafe void DestroyDrillList(std.AllocatorDrillList* allocator, DrillList* _Ptr)
    {
        DeleteDrillList(_Ptr, 0);
    }

    internal static unsafe std.ElementHw* ForwardOffsetListPointer(std.ElementHw* _Ptr)
    {
        std.ElementHw* result;
        result = (_Ptr);
        return result;
    }

    /// <summary>
    /// Clears the offset list's contents through DeleteOffsetList without releasing the 24-byte
    /// object itself, because flags is 0.
    /// </summary>
    internal static unsafe void DestroyOffsetList(std.AllocatorHw* allocator, std.ElementHw* _Ptr)
    {
        DeleteOffsetList(_Ptr, 0);
    }

    internal static unsafe FootprintNode* ForwardFootprintNodePointer(FootprintNode* _Ptr)
    {
        FootprintNode* result;
        result = (_Ptr);
        return result;
    }

    /// <summary>
    /// With flags 0, only FootprintNodeDestructor runs, and the 144-byte node stays allocated.
    /// </summary>
    internal static unsafe void DestroyFootprintNode(std.AllocatorFootprintNode* allocator, FootprintNode* _Ptr)
    {
        DeleteFootprintNode(_Ptr, 0);
    }

    internal static unsafe CCavity_FP_Index* ForwardCavityIndexPointer(CCavity_FP_Index* _Ptr)
    {
        CCavity_FP_Index* result;
        result = (_Ptr);
        return result;
    }

    internal static unsafe CDAG_Matrix* ForwardMatrixPointer(CDAG_Matrix* _Ptr)
    {
        CDAG_Matrix* result;
        result = (_Ptr);
        return result;
    }

    internal static unsafe CDAG_Node* ForwardNodePointer(CDAG_Node* _Ptr)
    {
        CDAG_Node* result;
        result = (_Ptr);
        return result;
    }

    internal static unsafe CMachiningInfo* ForwardMachiningInfoPointer(CMachiningInfo* _Ptr)
    {
        CMachiningInfo* result;
        result = (_Ptr);
        return result;
    }

    internal static unsafe std.DoubleVector* ForwardSegmentPointer(std.DoubleVector* _Ptr)
    {
        std.DoubleVector* result;
        result = (_Ptr);
        return result;
    }

    /// <summary>
    /// The segment's DoubleVectorDestructor runs, but its 32-byte block is not freed, since bit 0
    /// of flags is clear.
    /// </summary>
    internal static unsafe void DestroySegment(std.AllocatorDy* allocator, std.DoubleVector* _Ptr)
    {
        DeleteSegment(_Ptr, 0);
    }

    internal static unsafe Connecting_port* ForwardConnectingPortPointer(Connecting_port* _Ptr)
    {
        Connecting_port* result;
        result = (_Ptr);
        return result;
    }

    /// <summary>
    /// Replaces the vector's contents with [_First, _Last) and chooses one of three paths by
    /// comparing the source count with the current capacity and size. A larger count than capacity
    /// reallocates. A count between size and capacity overwrites the live elements and appends the
    /// rest. Otherwise the first count elements are overwritten and the surplus tail is removed.
    /// Elements are 4 bytes wide, as the pointer arithmetic below shows.
    /// </summary>
    internal static unsafe void InsertConnectingPortRange(std.PortVectorHandle* vector, Connecting_port* _First, Connecting_port* _Last, std.forward_iterator_tag tag)
    {
        ulong count;
        Connecting_port* middle;
        ulong newCapacity;
        ulong size;
        Connecting_port* newLast;
        ulong capacity;
        // The source length is measured once, before any change to the vector, so the same count
        // drives every branch.
        count = PassLength((ulong)(CountConnectingPortRange(_First, _Last)));
        FreeContainerBase(((std.PortVectorBase*)(vector)));
        // Size and capacity are both read before any reallocation. The old capacity is needed
        // later to free the old buffer with its original element count.
        size = ConnectingPortsSize(vector);
        capacity = CountPortElements(vector);
        if (count > capacity)
        {
            // The source needs more room than the buffer has. Before reallocating, the count is
            // checked against the maximum size and sent to the too-long handler if it exceeds it.
            if (count > ConnectingPortsMaxSize(vector))
            {
                ThrowConnectingPortsTooLong();
            }

            // New capacity grows by about half of the current capacity, or to count if that is
            // larger. For example, capacity 4 and count 5 give 6.
            newCapacity = GrowConnectingPortCapacity(vector, count);
            // A null head means no buffer exists yet, so there is nothing to remove or deallocate.
            if (*((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector))))) != null)
            {
                // Existing elements are removed before their storage is released, and both steps
                // read the head before ReserveConnectingPorts overwrites it.
                RemovePortRange(vector, *((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector))))), *((Connecting_port**)(GetPortVectorLast(((std.PortVectorBase*)(vector))))));
                DeallocatePortBuffer(GetPortBufferFromBase(((std.PortVectorBase*)(vector))), *((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector))))), capacity);
            }

            // ReserveConnectingPorts first nulls all three slots and then installs the new buffer
            // with last equal to head. The following copy therefore writes from the start and its
            // result becomes the new last.
            ReserveConnectingPorts(vector, newCapacity);
            *((Connecting_port**)(GetPortVectorLast(((std.PortVectorBase*)(vector))))) = CopyConnectingPortRangeTo(vector, _First, _Last, *((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector))))));
        }
        else if (count > size)
        {
            // Here size < count <= capacity. For example, with size 3, capacity 5 and count 4, the
            // first 3 source elements overwrite the live ones in place. The 1 remaining element is
            // then copied into raw storage starting at the current last.
            middle = AdvanceConnectingPort(_First, (long)size);
            CopyConnectingPorts(_First, middle, *((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector))))));
            *((Connecting_port**)(GetPortVectorLast(((std.PortVectorBase*)(vector))))) = CopyConnectingPortRangeTo(vector, middle, _Last, *((Connecting_port**)(GetPortVectorLast(((std.PortVectorBase*)(vector))))));
        }
        else
        {
            // Here count <= size. newLast is head + count elements (count * 4 bytes). For example,
            // with size 5 and count 2, newLast sits 8 bytes past head.
            newLast = (Connecting_port*)((byte*)(*((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector)))))) + count * 4ul);
            CopyConnectingPorts(_First, _Last, *((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector))))));
            // After the first count elements are overwritten, the elements from newLast to the old
            // last are removed, and only then is last moved back, so the size drops to count.
            RemovePortRange(vector, newLast, *((Connecting_port**)(GetPortVectorLast(((std.PortVectorBase*)(vector))))));
            *((Connecting_port**)(GetPortVectorLast(((std.PortVectorBase*)(vector))))) = newLast;
        }
    }

    internal static unsafe int* ForwardIntPointer(int* _Ptr)
    {
        int* result;
        result = (_Ptr);
        return result;
    }

    /// <summary>
    /// The int counterpart of InsertConnectingPortRange, with the same three cases. It reallocates
    /// when the source count exceeds capacity, overwrites and appends when it lies between size and
    /// capacity, and otherwise overwrites and trims. Ints are 4 bytes, which matches the count * 4
    /// offset used for newLast.
    /// </summary>
    internal static unsafe void InsertIntRange(std.IntVectorHandle* vector, int* _First, int* _Last, std.forward_iterator_tag tag)
    {
        ulong count;
        int* middle;
        ulong newCapacity;
        ulong size;
        int* newLast;
        ulong capacity;
        count = PassLength((ulong)(CountIntRange(_First, _Last)));
        FreeIntContainerBase(((std.IntVectorBase*)(vector)));
        size = IntBufferSize(vector);
        capacity = CountIntElements(vector);
        if (count > capacity)
        {
            if (count > IntBufferMaxSize(vector))
            {
                ThrowIntBufferTooLong();
            }

            // Growth follows GrowIntBufferCapacity. A buffer of capacity 8 receiving 10 ints is
            // grown to 12.
            newCapacity = GrowIntBufferCapacity(vector, count);
            if (*((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector))))) != null)
            {
                RemoveIntRange(vector, *((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector))))), *((int**)(GetIntVectorLast(((std.IntVectorBase*)(vector))))));
                DeallocateIntBuffer(GetIntBufferFromBase(((std.IntVectorBase*)(vector))), *((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector))))), capacity);
            }

            // The old buffer has already been released, so reserving resets the slots and the copy
            // fills the fresh buffer from its head.
            ReserveIntBuffer(vector, newCapacity);
            *((int**)(GetIntVectorLast(((std.IntVectorBase*)(vector))))) = CopyIntRangeTo(vector, _First, _Last, *((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector))))));
        }
        else if (count > size)
        {
            // Splits the source at the current size. The prefix overwrites live ints and the
            // suffix is copied into raw space after last.
            middle = AdvanceIntPointer(_First, (long)size);
            CopyInts(_First, middle, *((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector))))));
            *((int**)(GetIntVectorLast(((std.IntVectorBase*)(vector))))) = CopyIntRangeTo(vector, middle, _Last, *((int**)(GetIntVectorLast(((std.IntVectorBase*)(vector))))));
        }
        else
        {
            // The shrink or equal case. If count equals size, the removal covers an empty range
            // and last stays where it was.
            newLast = (int*)((byte*)(*((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector)))))) + count * 4ul);
            CopyInts(_First, _Last, *((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector))))));
            RemoveIntRange(vector, newLast, *((int**)(GetIntVectorLast(((std.IntVectorBase*)(vector))))));
            *((int**)(GetIntVectorLast(((std.IntVectorBase*)(vector))))) = newLast;
        }
    }

    internal static unsafe long DistanceFootPrintIterators(CFootPrint** _First, CFootPrint** _Last, std.random_access_iterator_tag tag)
    {
        long count;
        // The pointer byte gap is divided by 1408, the stride of a CFootPrint, so a gap of 2816
        // bytes gives 2.
        count = (long)(((long)(*_Last) - (long)(*_First)) / 1408);
        return count;
    }

    internal static unsafe CFootPrint* OffsetFootPrintIterator(CFootPrint* _Src, long offset)
    {
        CFootPrint* result;
        result = (_Src);
        return result;
    }

    internal static unsafe void AssignFootPrintIterator(CFootPrint** _It, CFootPrint* _UIt)
    {
        *_It = (_UIt);
    }

    internal static unsafe long DistanceCavityIterators(CCavity** _First, CCavity** _Last, std.random_access_iterator_tag tag)
    {
        long count;
        // CCavity elements are 1416 bytes apart, so a 4248-byte gap is 3 cavities.
        count = (long)(((long)(*_Last) - (long)(*_First)) / 1416);
        return count;
    }

    internal static unsafe CCavity* OffsetCavityIterator(CCavity* _Src, long offset)
    {
        CCavity* result;
        result = (_Src);
        return result;
    }

    internal static unsafe void AssignCavityIterator(CCavity** _It, CCavity* _UIt)
    {
        *_It = (_UIt);
    }

    internal static unsafe long DistanceEnvelopEntityIterators(CEnvelopEntity** _First, CEnvelopEntity** _Last, std.random_access_iterator_tag tag)
    {
        long count;
        // Uses a 104-byte stride. Pointers 520 bytes apart give 5.
        count = (long)(((long)(*_Last) - (long)(*_First)) / 104);
        return count;
    }

    internal static unsafe CEnvelopEntity* OffsetEnvelopEntityIterator(CEnvelopEntity* _Src, long offset)
    {
        CEnvelopEntity* result;
        result = (_Src);
        return result;
    }

    internal static unsafe void AssignEnvelopEntityIterator(CEnvelopEntity** _It, CEnvelopEntity* _UIt)
    {
        *_It = (_UIt);
    }

    internal static unsafe long DistancePortIterators(CPort** _First, CPort** _Last, std.random_access_iterator_tag tag)
    {
        long count;
        // Ports are 176 bytes apart. A 352-byte gap gives 2.
        count = (long)(((long)(*_Last) - (long)(*_First)) / 176);
        return count;
    }

    internal static unsafe CPort* OffsetPortIterator(CPort* _Src, long offset)
    {
        CPort* result;
        result = (_Src);
        return result;
    }

    internal static unsafe void AssignPortIterator(CPort** _It, CPort* _UIt)
    {
        *_It = (_UIt);
    }

    internal static unsafe long DistanceStepIterators(CStep** _First, CStep** _Last, std.random_access_iterator_tag tag)
    {
        long count;
        // Shifting right by 6 divides by 64, the stride of a CStep, so a 192-byte gap gives 3. For
        // a negative gap the arithmetic shift rounds toward negative infinity instead of toward
        // zero.
        count = (long)(((long)(*_Last) - (long)(*_First)) >> 6);
        return count;
    }

    internal static unsafe CStep* OffsetStepIterator(CStep* _Src, long offset)
    {
        CStep* result;
        result = (_Src);
        return result;
    }

    internal static unsafe void AssignStepIterator(CStep** _It, CStep* _UIt)
    {
        *_It = (_UIt);
    }

    internal static unsafe long DistanceConstraintIterators(CDistanceConstraintWithCavity** _First, CDistanceConstraintWithCavity** _Last, std.random_access_iterator_tag tag)
    {
        long count;
        // Constraints have a 56-byte stride, so a 168-byte gap is 3 elements.
        count = (long)(((long)(*_Last) - (long)(*_First)) / 56);
        return count;
    }

    internal static unsafe CDistanceConstraintWithCavity* OffsetDistanceConstraintIterator(CDistanceConstraintWithCavity* _Src, long offset)
    {
        CDistanceConstraintWithCavity* result;
        result = (_Src);
        return result;
    }

    internal static unsafe void AssignDistanceConstraintIterator(CDistanceConstraintWithCavity** _It, CDistanceConstraintWithCavity* _UIt)
    {
        *_It = (_UIt);
    }

    internal static unsafe void ClearStoredPortRange(std.ByteViewPr* first, std.ByteViewPr* last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe void ClearIntBufferRange(std.ByteViewPu* first, std.ByteViewPu* last, std.IteratorCategoryTag tag)
    {
    }

    internal static unsafe void UninitializedFillConnectingPorts(Connecting_port* first, Connecting_port* last, std.ByteViewPr* allocator, std.CopyTraitTag tag)
    {
    }

    internal static unsafe void UninitializedFillInts(int* first, int* last, std.ByteViewPu* allocator, std.CopyTraitTag tag)
    {
    }

    internal static unsafe long DistanceNodeIterators(CDAG_Node** _First, CDAG_Node** _Last, std.random_access_iterator_tag tag)
    {
        long count;
        // DAG nodes are 40 bytes apart. A 120-byte gap gives 3.
        count = (long)(((long)(*_Last) - (long)(*_First)) / 40);
        return count;
    }

    internal static unsafe CDAG_Node* OffsetNodeIterator(CDAG_Node* _Src, long offset)
    {
        CDAG_Node* result;
        result = (_Src);
        return result;
    }

    internal static unsafe void AssignNodeIterator(CDAG_Node** _It, CDAG_Node* _UIt)
    {
        *_It = (_UIt);
    }

    /// <summary>
    /// Reinterprets the holder's address as an int pointer. The callers rely on the int being at
    /// the holder's start, because no offset is applied.
    /// </summary>
    internal static unsafe int* ForwardIntFromValue(std.ValueHolder* _Val)
    {
        int* result;
        result = (int*)((_Val));
        return result;
    }

    /// <summary>
    /// Converts an element count into a byte size for 16-byte elements and saturates instead of
    /// wrapping. 1152921504606846975 is 2^60 - 1, the largest count whose product with 16 fits in
    /// 64 bits. Any larger count yields ulong.MaxValue. For example, a count of 3 gives 48.
    /// </summary>
    internal static ulong MaxElementsForSize16(ulong _Count)
    {
        ulong bytes;
        ulong result;
        bytes = (ulong)((_Count << 4));
        if (1152921504606846975ul < _Count)
        {
            bytes = 18446744073709551615ul;
        }

        result = (ulong)(bytes);
        return result;
    }

    /// <summary>
    /// The 8-byte variant. Counts above 2^61 - 1 saturate to ulong.MaxValue, and a count of 5 gives
    /// 40.
    /// </summary>
    internal static ulong MaxElementsForSize8(ulong _Count)
    {
        ulong bytes;
        ulong result;
        bytes = (ulong)((_Count << 3));
        if (2305843009213693951ul < _Count)
        {
            bytes = 18446744073709551615ul;
        }

        result = (ulong)(bytes);
        return result;
    }

    /// <summary>
    /// For 32-byte elements, the cutoff is 2^59 - 1, and 4 elements give 128 bytes.
    /// </summary>
    internal static ulong MaxElementsForSize32(ulong _Count)
    {
        ulong bytes;
        ulong result;
        bytes = (ulong)((_Count << 5));
        if (576460752303423487ul < _Count)
        {
            bytes = 18446744073709551615ul;
        }

        result = (ulong)(bytes);
        return result;
    }

    /// <summary>
    /// 168 does not divide 2^64 - 1 exactly. 109802048057794950 is the floor of (2^64 - 1) / 168,
    /// so the largest accepted count still yields a product that fits. A count of 2 gives 336.
    /// </summary>
    internal static ulong MaxElementsForSize168(ulong _Count)
    {
        ulong bytes;
        ulong result;
        bytes = (ulong)(_Count * 168ul);
        if (109802048057794950ul < _Count)
        {
            bytes = 18446744073709551615ul;
        }

        result = (ulong)(bytes);
        return result;
    }

    /// <summary>
    /// The cutoff is the floor of (2^64 - 1) / 152. A count of 3 gives 456 bytes.
    /// </summary>
    internal static ulong MaxElementsForSize152(ulong _Count)
    {
        ulong bytes;
        ulong result;
        bytes = (ulong)(_Count * 152ul);
        if (121360158379668102ul < _Count)
        {
            bytes = 18446744073709551615ul;
        }

        result = (ulong)(bytes);
        return result;
    }

    /// <summary>
    /// The 88-byte variant uses the floor of (2^64 - 1) / 88 as its cutoff. A count of 2 gives 176.
    /// </summary>
    internal static ulong MaxElementsForSize88(ulong _Count)
    {
        ulong bytes;
        ulong result;
        bytes = (ulong)(_Count * 88ul);
        if (209622091746699450ul < _Count)
        {
            bytes = 18446744073709551615ul;
        }

        result = (ulong)(bytes);
        return result;
    }

    /// <summary>
    /// For 144-byte elements, a count of 2 gives 288 bytes, and counts beyond the cutoff saturate.
    /// </summary>
    internal static ulong MaxElementsForSize144(ulong _Count)
    {
        ulong bytes;
        ulong result;
        bytes = (ulong)(_Count * 144ul);
        if (128102389400760775ul < _Count)
        {
            bytes = 18446744073709551615ul;
        }

        result = (ulong)(bytes);
        return result;
    }

    /// <summary>
    /// For 120-byte elements, a count of 3 gives 360 bytes, and counts past the cutoff give
    /// ulong.MaxValue.
    /// </summary>
    internal static ulong MaxElementsForSize120(ulong _Count)
    {
        ulong bytes;
        ulong result;
        bytes = (ulong)(_Count * 120ul);
        if (153722867280912930ul < _Count)
        {
            bytes = 18446744073709551615ul;
        }

        result = (ulong)(bytes);
        return result;
    }

    /// <summary>
    /// Runs the entity's destructor and, only when bit 0 of flags is set, frees its 104-byte block.
    /// Either way it returns the original pointer, which points to freed memory when the bit was
    /// set. Flags 0, as DestroyEnvelopEntity passes, leaves the storage allocated. The other
    /// Delete* methods below follow the same pattern with their own destructor and block size.
    /// </summary>
    internal static unsafe void* DeleteEnvelopEntity(CEnvelopEntity* _Ptr, uint flags)
    {
        void* result;
        EnvelopEntityDestructor(_Ptr);
        if ((flags & 1) != 0)
        {
            delete(((void*)(_Ptr)), 104);
        }

        result = ((void*)(_Ptr));
        return result;
    }

    internal static unsafe void* DeleteDrillList(DrillList* _Ptr, uint flags)
    {
        void* result;
        DrillListDestructor(_Ptr);
        if ((flags & 1) != 0)
        {
            delete(((void*)(_Ptr)), 88);
        }

        result = ((void*)(_Ptr));
        return result;
    }

    internal static unsafe void* DeleteOffsetList(std.ElementHw* _Ptr, uint flags)
    {
        void* result;
        // Here the cleanup step is ClearOffsetList, which releases the list's element storage
        // before the optional free of the 24-byte object.
        ClearOffsetList(_Ptr);
        if ((flags & 1) != 0)
        {
            delete(((void*)(_Ptr)), 24);
        }

        result = ((void*)(_Ptr));
        return result;
    }

    internal static unsafe void* DeleteFootprintNode(FootprintNode* _Ptr, uint flags)
    {
        void* result;
        FootprintNodeDestructor(_Ptr);
        if ((flags & 1) != 0)
        {
            delete(((void*)(_Ptr)), 144);
        }

        result = ((void*)(_Ptr));
        return result;
    }

    internal static unsafe void* DeleteSegment(std.DoubleVector* _Ptr, uint flags)
    {
        void* result;
        DoubleVectorDestructor(_Ptr);
        if ((flags & 1) != 0)
        {
            delete(((void*)(_Ptr)), 32);
        }

        result = ((void*)(_Ptr));
        return result;
    }

    /// <summary>
    /// Reaches the list's size base by two successive pointer reinterpretations with no offset, so
    /// the returned pointer has the same address as node.
    /// </summary>
    internal static unsafe std.ListSizeBase* ResolveBaseKm(std.ListNodeBase* node)
    {
        std.ListSizeBase* result;
        result = CastNmToKm(CastNlToNm(((std.NodeBase*)(node))));
        return result;
    }

    /// <summary>
    /// Compares two ints through the ordering object found at the pair's address. IsLessThanAt
    /// decides the result, and the MarshalAs attribute makes it cross native boundaries as a single
    /// byte.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsLessInt(std.PairBase* pair, int* _Left, int* _Right)
    {
        bool result;
        result = IsLessThanAt(GetHdBase(((std.ListNodeBase*)(pair))), _Left, _Right);
        return result;
    }

    internal static unsafe void ClearOffsetList(std.ElementHw* list)
    {
        ReleaseOffsetListStorage(list);
    }

    /// <summary>
    /// Discards any current buffer pointers, then allocates room for _Newcapacity ports. It returns
    /// false and leaves head, last and end null when the requested capacity is 0. Otherwise it sets
    /// last to head, making the vector empty, and sets end to head + capacity * 4 bytes, then
    /// returns true. The old buffer is not freed here, so callers must release it first, as
    /// InsertConnectingPortRange does.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ReserveConnectingPorts(std.PortVectorHandle* vector, ulong _Newcapacity)
    {
        bool result;
        *((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector))))) = null;
        *((Connecting_port**)(GetPortVectorLast(((std.PortVectorBase*)(vector))))) = null;
        *((Connecting_port**)(GetPortVectorEnd(((std.PortVectorBase*)(vector))))) = null;
        // A zero request allocates nothing, so the three slots stay null and the vector is empty
        // with no storage.
        if (_Newcapacity == 0ul)
        {
            result = false;
        }
        else
        {
            // The request is checked against the maximum size before any allocation is attempted.
            if (_Newcapacity > ConnectingPortsMaxSize(vector))
            {
                ThrowConnectingPortsTooLong();
            }

            *((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector))))) = AllocateConnectingPorts(GetPortBufferFromBase(((std.PortVectorBase*)(vector))), _Newcapacity);
            *((Connecting_port**)(GetPortVectorLast(((std.PortVectorBase*)(vector))))) = *((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector)))));
            *((Connecting_port**)(GetPortVectorEnd(((std.PortVectorBase*)(vector))))) = (Connecting_port*)((byte*)(*((Connecting_port**)(GetPortVectorHead(((std.PortVectorBase*)(vector)))))) + _Newcapacity * 4ul);
            // For example, a capacity of 6 gives an end 24 bytes past head.
            result = true;
        }

        return result;
    }

    /// <summary>
    /// Picks a capacity at least _Newsize long, preferring 1.5 times the current capacity. The
    /// limit is the maximum size minus half the capacity. If capacity exceeds it, capacity +
    /// capacity / 2 would pass the maximum, so exactly _Newsize is returned. For example, capacity
    /// 10 and request 12 give 15, while capacity 10 and request 20 give 20. A capacity of 0 gives
    /// geometric 0, so the request is returned.
    /// </summary>
    internal static unsafe ulong GrowConnectingPortCapacity(std.PortVectorHandle* vector, ulong _Newsize)
    {
        ulong result;
        ulong capacity;
        ulong limit;
        capacity = (ulong)(CountPortElements(vector));
        limit = (ulong)(ConnectingPortsMaxSize(vector) - (capacity / 2));
        if (capacity > limit)
        {
            result = _Newsize;
        }
        else
        {
            ulong geometric;
            geometric = (ulong)((capacity + (capacity / 2)));
            if (geometric < _Newsize)
            {
                result = _Newsize;
            }
            else
            {
                result = geometric;
            }
        }

        return result;
    }

    /// <summary>
    /// Counts live ports by taking the byte distance between the two slots read here and shifting
    /// right by 2 for 4-byte elements. A 20-byte span means 5 ports.
    /// </summary>
    internal static unsafe ulong ConnectingPortsSize(std.PortVectorHandle* vector)
    {
        ulong result;
        result = (ulong)(((long)(*((Connecting_port**)(GetPortVectorTail(((std.PortVectorBase*)(vector)))))) - (long)(*((Connecting_port**)(GetPortVectorStart(((std.PortVectorBase*)(vector))))))) >> 2);
        return result;
    }

    /// <summary>
    /// The int version of the reserve step. It clears all three slots, returns false for a zero
    /// capacity, and otherwise allocates, sets last to head and sets end to 4 * capacity bytes past
    /// head.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ReserveIntBuffer(std.IntVectorHandle* vector, ulong _Newcapacity)
    {
        bool result;
        *((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector))))) = null;
        *((int**)(GetIntVectorLast(((std.IntVectorBase*)(vector))))) = null;
        *((int**)(GetIntVectorEnd(((std.IntVectorBase*)(vector))))) = null;
        if (_Newcapacity == 0ul)
        {
            result = false;
        }
        else
        {
            if (_Newcapacity > IntBufferMaxSize(vector))
            {
                ThrowIntBufferTooLong();
            }

            *((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector))))) = AllocateIntBuffer(GetIntBufferFromBase(((std.IntVectorBase*)(vector))), _Newcapacity);
            *((int**)(GetIntVectorLast(((std.IntVectorBase*)(vector))))) = *((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector)))));
            *((int**)(GetIntVectorEnd(((std.IntVectorBase*)(vector))))) = (int*)((byte*)(*((int**)(GetIntVectorHeadPtr(((std.IntVectorBase*)(vector)))))) + _Newcapacity * 4ul);
            result = true;
        }

        return result;
    }

    /// <summary>
    /// The same growth rule as the port version but bounded by IntBufferMaxSize. A capacity of 7
    /// grows to 10, since integer division gives 7 / 2 = 3.
    /// </summary>
    internal static unsafe ulong GrowIntBufferCapacity(std.IntVectorHandle* vector, ulong _Newsize)
    {
        ulong result;
        ulong capacity;
        ulong limit;
        capacity = (ulong)(CountIntElements(vector));
        limit = (ulong)(IntBufferMaxSize(vector) - (capacity / 2));
        if (capacity > limit)
        {
            result = _Newsize;
        }
        else
        {
            ulong geometric;
            geometric = (ulong)((capacity + (capacity / 2)));
            if (geometric < _Newsize)
            {
                result = _Newsize;
            }
            else
            {
                result = geometric;
            }
        }

        return result;
    }

    /// <summary>
    /// Counts ints by taking the byte span between the vector's head and tail and shifting right by
    /// 2. A 16-byte span holds 4 ints.
    /// </summary>
    internal static unsafe ulong IntBufferSize(std.IntVectorHandle* vector)
    {
        ulong result;
        result = (ulong)(((long)(*((int**)(GetIntVectorTail(((std.IntVectorBase*)(vector)))))) - (long)(*((int**)(GetIntVectorHead(((std.IntVectorBase*)(vector))))))) >> 2);
        return result;
    }

    /// <summary>
    /// A plain reinterpretation, with no offset, from the node base to the size base. CastNmToKm
    /// carries the same address on to the list size base.
    /// </summary>
    internal static unsafe std.SizeBase* CastNlToNm(std.NodeBase* node)
    {
        std.SizeBase* result;
        result = (std.SizeBase*)((node));
        return result;
    }

    internal static unsafe std.ListSizeBase* CastNmToKm(std.SizeBase* node)
    {
        std.ListSizeBase* result;
        result = (std.ListSizeBase*)((node));
        return result;
    }

    /// <summary>
    /// Gets the int ordering node that IsLessInt compares with by reinterpreting the list node's
    /// address.
    /// </summary>
    internal static unsafe std.IntOrderNode* GetHdBase(std.ListNodeBase* node)
    {
        std.IntOrderNode* result;
        result = CastNlToHe(((std.NodeBase*)(node)));
        return result;
    }

    /// <summary>
    /// Releases the list's offset-info buffer, but only if one exists. It first resets the
    /// container base, then destroys the elements between storage start and last. Next it frees the
    /// block for the element count that OffsetInfoCount reports, and finally nulls the three slots,
    /// which leaves the list empty with no storage. Calling it again finds a null start and does
    /// nothing.
    /// </summary>
    internal static unsafe void ReleaseOffsetListStorage(std.ElementHw* list)
    {
        ResetOffsetInfoContainer(((std.AllocatorBase*)(list)));
        if (*((COffsetInfo**)(GetOffsetInfoStoragePointer(((std.AllocatorBase*)(list))))) != null)
        {
            // Elements are destroyed before their memory is returned. The slots are nulled only
            // after both steps, because each step reads them.
            InsertOffsetInfoRange(list, *((COffsetInfo**)(GetOffsetInfoStoragePointer(((std.AllocatorBase*)(list))))), *((COffsetInfo**)(GetOffsetInfoLast(((std.AllocatorBase*)(list))))));
            DeallocateOffsetInfos(GetOffsetInfoAllocator(((std.AllocatorBase*)(list))), *((COffsetInfo**)(GetOffsetInfoStoragePointer(((std.AllocatorBase*)(list))))), OffsetInfoCount(list));
            *((COffsetInfo**)(GetOffsetInfoStoragePointer(((std.AllocatorBase*)(list))))) = null;
            *((COffsetInfo**)(GetOffsetInfoLast(((std.AllocatorBase*)(list))))) = null;
            *((COffsetInfo**)(GetOffsetInfoEnd(((std.AllocatorBase*)(list))))) = null;
        }
    }

    /// <summary>
    /// The largest connecting-port count, 2^62 - 1. This is the floor of (2^64 - 1) / 4, matching
    /// 4-byte ports, and is the same regardless of the allocator.
    /// </summary>
    internal static unsafe ulong MaxConnectingPortCount(std.ByteViewPr* allocator)
    {
        ulong result;
        result = 4611686018427387903ul;
        return result;
    }

    /// <summary>
    /// Asks AllocateBytes for the size that MaxAllocationBytes6 derives from _Count, then treats
    /// the raw block as a port array.
    /// </summary>
    internal static unsafe Connecting_port* AllocateConnectingPorts(std.ByteViewPr* allocator, ulong _Count)
    {
        Connecting_port* result;
        result = (Connecting_port*)((AllocateBytes(MaxAllocationBytes6(_Count))));
        return result;
    }

    /// <summary>
    /// The int buffer has the same cap as the port buffer, 2^62 - 1, since both hold 4-byte
    /// elements.
    /// </summary>
    internal static unsafe ulong MaxIntBufferCount(std.ByteViewPu* allocator)
    {
        ulong result;
        result = 4611686018427387903ul;
        return result;
    }

    internal static unsafe int* AllocateIntBuffer(std.ByteViewPu* allocator, ulong _Count)
    {
        int* result;
        result = (int*)((AllocateBytes(MaxAllocationBytes6(_Count))));
        return result;
    }

    /// <summary>
    /// The storage slot sits at the container's own address, reached through
    /// GetOffsetInfoContainerBase with no offset.
    /// </summary>
    internal static unsafe COffsetInfo** GetOffsetInfoStoragePointer(std.AllocatorBase* container)
    {
        COffsetInfo** result;
        result = (COffsetInfo**)((GetOffsetInfoContainerBase(container)));
        return result;
    }

    /// <summary>
    /// The allocator is found at the container's address by reinterpreting it as an allocator
    /// reference.
    /// </summary>
    internal static unsafe std.AllocatorRef* GetOffsetInfoAllocator(std.AllocatorBase* container)
    {
        std.AllocatorRef* result;
        result = CastRjToRi(((std.AllocatorBaseCore*)(container)));
        return result;
    }

    internal static unsafe void ResetOffsetInfoContainer(std.AllocatorBase* container)
    {
        // Resets the container base that sits at the list's address before the buffer is released.
        ReleaseContainerBase0(((std._Container_base0*)(GetOffsetInfoContainerBase(container))));
    }

    internal static unsafe std.IntOrderNode* CastNlToHe(std.NodeBase* node)
    {
        std.IntOrderNode* result;
        result = (std.IntOrderNode*)((node));
        return result;
    }

    internal static unsafe void InsertOffsetInfoRange(std.ElementHw* list, COffsetInfo* _First, COffsetInfo* _Last)
    {
        // Despite the name, this only destroys the offset-info elements in [_First, _Last) using
        // the list's allocator. It neither inserts nor frees memory.
        DestroyOffsetInfoRange(_First, _Last, GetOffsetInfoAllocator(((std.AllocatorBase*)(list))));
    }

    internal static unsafe ulong OffsetInfoCount(std.ElementHw* list)
    {
        ulong result;
        // Divides the byte gap between two slots by 32, the offset-info stride, so a 96-byte gap
        // means 3 entries. The result becomes the element count that is passed to
        // DeallocateOffsetInfos.
        result = (ulong)(((long)(*((COffsetInfo**)(GetOffsetInfoLastSlot(((std.AllocatorBase*)(list)))))) - (long)(*((COffsetInfo**)(GetOffsetInfoEndSlot(((std.AllocatorBase*)(list))))))) >> 5);
        return result;
    }

    internal static unsafe void DeallocateOffsetInfos(std.AllocatorRef* allocator, COffsetInfo* _Ptr, ulong _Count)
    {
        // Frees _Count * 32 bytes, so 3 offset infos release 96 bytes. The count must match the
        // one used when the block was allocated.
        DeallocateBytes(((void*)(_Ptr)), _Count << 5);
    }

    internal static unsafe std.AllocatorRef* CastRjToRi(std.AllocatorBaseCore* container)
    {
        std.AllocatorRef* result;
        result = (std.AllocatorRef*)((container));
        return result;
    }

    internal static unsafe COffsetInfo** GetOffsetInfoEndSlot(std.AllocatorBase* container)
    {
        COffsetInfo** result;
        // The slot pointer is the container address itself, reached through GetRhBase.
        result = (COffsetInfo**)((GetRhBase(container)));
        return result;
    }

    internal static unsafe std.AllocatorStorage* GetOffsetInfoContainerBase(std.AllocatorBase* container)
    {
        std.AllocatorStorage* result;
        result = CastRjToRk(((std.AllocatorBaseCore*)(container)));
        return result;
    }

    internal static unsafe std.AllocatorStorage* CastRjToRk(std.AllocatorBaseCore* container)
    {
        std.AllocatorStorage* result;
        result = (std.AllocatorStorage*)((container));
        return result;
    }

    internal static unsafe std.AllocatorStorage* GetRhBase(std.AllocatorBase* container)
    {
        std.AllocatorStorage* result;
        result = CastRjToRkChecked(((std.AllocatorBaseCore*)(container)));
        return result;
    }

    internal static unsafe std.AllocatorStorage* CastRjToRkChecked(std.AllocatorBaseCore* container)
    {
        std.AllocatorStorage* result;
        result = (std.AllocatorStorage*)((container));
        return result;
    }

    internal static unsafe CPoint2D* ForwardPoint2DPointer(CPoint2D* _Arg)
    {
        CPoint2D* result;
        result = (_Arg);
        return result;
    }

    internal static unsafe std.piecewise_construct_t* ForwardPiecewiseTag(std.piecewise_construct_t* _Arg)
    {
        std.piecewise_construct_t* result;
        result = (_Arg);
        return result;
    }

    internal static unsafe std.PointerHolderQt* ForwardQtPointer(std.PointerHolderQt* _Arg)
    {
        std.PointerHolderQt* result;
        result = (_Arg);
        return result;
    }

    internal static unsafe std.ReleasableEh* ForwardEhPointer(std.ReleasableEh* _Arg)
    {
        std.ReleasableEh* result;
        result = (_Arg);
        return result;
    }

    internal static unsafe std.ContainerRef* ForwardHbPointer(std.ContainerRef* _Arg)
    {
        std.ContainerRef* result;
        result = (_Arg);
        return result;
    }

    internal static unsafe bool* ForwardBoolPointer(bool* _Arg)
    {
        bool* result;
        result = (_Arg);
        return result;
    }

    internal static unsafe std.ContainerRef* ForwardHbPointerCopy(std.ContainerRef* _Arg)
    {
        std.ContainerRef* result;
        result = (_Arg);
        return result;
    }

    /// <summary>
    /// The tag local only selects the random-access overload of CountByteRange. The iterators are
    /// passed through by address.
    /// </summary>
    internal static unsafe long CountHgIterators(std.ByteVector** _First, std.ByteVector** _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = CountByteRange(_First, _Last, tag);
        return count;
    }

    /// <summary>
    /// Moves the iterator at _Where by _Off elements through the random-access overload of
    /// AdvanceByteIterator, and updates it in place.
    /// </summary>
    internal static unsafe void AdvanceHgIterator(std.ByteVector** _Where, long _Off)
    {
        std.random_access_iterator_tag tag;
        AdvanceByteIterator(_Where, _Off, tag);
    }

    internal static unsafe long CountDoubleIterators(double** _First, double** _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = CountDoubleRange(_First, _Last, tag);
        return count;
    }

    internal static unsafe void AdvanceDoubleIterator(double** _Where, long _Off)
    {
        std.random_access_iterator_tag tag;
        // This call has three arguments, so it resolves to the tag-taking overload rather than to
        // this method itself. That avoids recursion.
        AdvanceDoubleIterator(_Where, _Off, tag);
    }

    internal static unsafe std._Really_trivial_ptr_iterator_tag* ForwardTrivialPtrTag(std._Really_trivial_ptr_iterator_tag* tag, double** first, double** last)
    {
        std._Really_trivial_ptr_iterator_tag* result;
        result = (tag);
        return result;
    }

    /// <summary>
    /// The trivially-copyable tag selects this overload, and the whole range is copied as raw
    /// memory by CopyDoubleMemory. Its return value is passed back unchanged.
    /// </summary>
    internal static unsafe double* CopyDoubleRange(double* _First, double* _Last, double* _Dest, std._Trivially_copyable_ptr_iterator_tag tag)
    {
        double* result;
        result = CopyDoubleMemory(_First, _Last, _Dest);
        return result;
    }

    /// <summary>
    /// Counts the SL-ratio range through the random-access overload of CountSlRatioRange. The local
    /// tag only steers overload selection.
    /// </summary>
    internal static unsafe long CountSLRatioIterators(CSLRatio** _First, CSLRatio** _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = CountSlRatioRange(_First, _Last, tag);
        return count;
    }

    /// <summary>
    /// Note the differing case, AdvanceSlRatioIterator. This forwards to that separate
    /// three-argument method, which moves the iterator in place by _Off elements.
    /// </summary>
    internal static unsafe void AdvanceSLRatioIterator(CSLRatio** _Where, long _Off)
    {
        std.random_access_iterator_tag tag;
        AdvanceSlRatioIterator(_Where, _Off, tag);
    }

    /// <summary>
    /// Counts the manifold-stamping range by forwarding to the random-access overload of
    /// CountManifoldStampingRange.
    /// </summary>
    internal static unsafe long CountManifoldStampingIterators(CManifoldStamping** _First, CManifoldStamping** _Last)
    {
        long count;
        std.random_access_iterator_tag tag;
        count = CountManifoldStampingRange(_First, _Last, tag);
        return count;
    }
}
