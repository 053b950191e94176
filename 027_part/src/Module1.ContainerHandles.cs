/*
 * Provides helpers over containers laid out as raw native memory. Element access multiplies an
 * index by a fixed element size and adds it to a start pointer read as a 64-bit value. Appending
 * constructs the element at the stored end pointer and only then moves that pointer forward, and
 * clearing destroys the range before pulling the end back to the start. Iterator and view handles
 * keep a node pointer in their first 8 bytes, which is what they are set, reset and compared by.
 * Tolerance-based double comparisons, angle conversion, a subtraction-based remainder and
 * byte-level C stdio wrappers share the class, alongside many casts and pass-through helpers.
 */
using std;
using std.Handles;

partial class Module1 {
    /// <summary>
    /// Hands the out_of_bounds object to guj as an exception pointer and does nothing more.
    /// </summary>
    internal static unsafe void ThrowOutOfBounds(ob.out_of_bounds* a) => guj((exception*)a);

    /// <summary>
    /// Reads the buffer start through nkz as a raw address and adds 4 bytes per position, with no
    /// bounds check; position 3 gives start + 12.
    /// </summary>
    internal static unsafe int* GetElementAddress(pn* a, ulong _Pos) {
        int* b = (int*)(*(long*)nkz((ps*)a) + (long)(_Pos * 4ul));
        return b;
    }

    /// <summary>
    /// Nothing happens unless the request exceeds ith(a). A request that also exceeds jpd(a) calls
    /// jpa() before lch runs with the requested count. Example: with ith at 8, a request of 8 makes
    /// no call, and a request of 20 with jpd at 100 reaches only lch(a, 20).
    /// </summary>
    internal static unsafe void ReserveCapacity(pn* a, ulong _Newcapacity) {
        if (_Newcapacity > ith(a)) {
            if (_Newcapacity > jpd(a)) {
                jpa();
            }
            lch(a, _Newcapacity);
        }
    }

    /// <summary>
    /// Takes the handle's first 8 bytes as the pn address and forwards the copy to UninitCopyInts,
    /// returning the position that call gives back.
    /// </summary>
    internal static unsafe int* CopyIntsFromBuffer(NativeHandle* a, int* _Dest, ulong _Count) {
        int* b = UninitCopyInts((pn*)*(long*)a, _Dest, _Count);
        return b;
    }

    /// <summary>
    /// Writes the pointer's 64-bit value into the handle's first 8 bytes and returns the handle for
    /// chaining.
    /// </summary>
    internal static unsafe NativeHandle* SetPointerValue(NativeHandle* a, pn* _This) {
        *(long*)a = (long)_This;
        return a;
    }

    /// <summary>
    /// Consists of two reinterpreting casts and touches no data.
    /// </summary>
    internal static unsafe vz* GetVectorBase(wa* a) {
        vz* b = ToVectorCast(ToBaseCast((wi*)a));
        return b;
    }

    /// <summary>
    /// Follows the pattern of the RangeEquals helpers below: reinterpret the container as its base
    /// layout, obtain a comparer through a helper, and let kxw produce the answer.
    /// </summary>
    internal static unsafe bool RangeEqualsList(vu* a, ElementIb* _Left, ElementIb* _Right) {
        bool b = kxw(ToComparerCast((wa*)a), _Left, _Right);
        return b;
    }

    /// <summary>
    /// ldg does the element work with the allocator obtained from ndi, and the returned pointer is
    /// the destination position ldg reports.
    /// </summary>
    internal static unsafe ElementIb* CopyRangeToDest(Vector8* a, ElementIb* _First, ElementIb* _Last, ElementIb* _Dest) {
        ElementIb* b = ldg(_First, _Last, _Dest, ndi((Vector8Base*)a));
        return b;
    }

    internal static unsafe bool RangeEqualsSet(ca* a, ElementIb* _Left, ElementIb* _Right) {
        bool b = kxw(hsq((TreeNodeBase*)a), _Left, _Right);
        return b;
    }

    internal static unsafe bool RangeEqualsMap(cb* a, ElementIb* _Left, ElementIb* _Right) {
        bool b = kxw(hsv((TreeIterBase*)a), _Left, _Right);
        return b;
    }

    internal static unsafe bool RangeEqualsDeque(cc* a, ElementIb* _Left, ElementIb* _Right) {
        bool b = kxw(hta((HashNodeBase*)a), _Left, _Right);
        return b;
    }

    /// <summary>
    /// Shares the RangeEquals shape, but the result here comes from IsLessThanAt on int pointers
    /// rather than from kxw.
    /// </summary>
    internal static unsafe bool RangeEqualsInts(cd* a, int* _Left, int* _Right) {
        bool b = IsLessThanAt(htf((HashIterBase*)a), _Left, _Right);
        return b;
    }

    /// <summary>
    /// Uses the same indexing as GetElementAddress at 40 bytes per element, so position 2 is start
    /// + 80.
    /// </summary>
    internal static unsafe CDAG_Node* GetNodeAt(Vector40* a, ulong _Pos) {
        CDAG_Node* b = (CDAG_Node*)(*(long*)ndu((Vector40Base*)a) + (long)(_Pos * 40ul));
        return b;
    }

    internal static unsafe void DestroyNodes(Vector40* a) => hkk(a);

    /// <summary>
    /// Only resets the head through ZeroInitNodeHead and releases nothing by itself.
    /// </summary>
    internal static unsafe Vector40* ClearNodes(Vector40* a) {
        ZeroInitNodeHead((Vector40Base*)a);
        return a;
    }

    internal static unsafe int* UninitCopyInts(pn* a, int* _Dest, ulong _Count) {
        int* b = ldh(_Dest, _Count, nla((ps*)a));
        return b;
    }

    internal static unsafe wj* ToBaseCast(wi* a) {
        wj* b = (wj*)a;
        return b;
    }

    internal static unsafe vz* ToVectorCast(wj* a) {
        vz* b = (vz*)a;
        return b;
    }

    internal static unsafe lv* ToComparerCast(wa* a) {
        lv* b = ToListCast((wi*)a);
        return b;
    }

    /// <summary>
    /// Makes the same ldg call as CopyRangeToDest but drops the returned position, and the trailing
    /// tag argument is ignored.
    /// </summary>
    internal static unsafe void CopyRangeDiscard(Vector8* a, ElementIb* _First, ElementIb* _Last, ElementIb* _Dest, bt __unnamed003) => ldg(_First, _Last, _Dest, ndi((Vector8Base*)a));

    /// <summary>
    /// Passes a default tag value on; the ZeroInit helpers never read their tag parameter.
    /// </summary>
    internal static unsafe Vector40Base* ZeroInitNodeHead(Vector40Base* a) {
        _Zero_then_variadic_args_t b = default;
        ZeroInitVectorHead((mf*)a, b);
        return a;
    }

    internal static unsafe lv* ToListCast(wi* a) {
        lv* b = (lv*)a;
        return b;
    }

    internal static unsafe void CopyIntRangeDiscard(pn* a, int* _First, int* _Last, int* _Dest, bt __unnamed003) => ldj(_First, _Last, _Dest, nla((ps*)a));

    /// <summary>
    /// Each ZeroInit head helper passes its pointer through an identity cast and then calls one
    /// initializer for that layout; the tag argument is unused in all five.
    /// </summary>
    internal static unsafe lt* ZeroInitListHead(lt* a, _Zero_then_variadic_args_t A_0) {
        ldm((ik*)IdentityListNode((DestroyerInt*)a));
        return a;
    }

    internal static unsafe lx* ZeroInitSetHead(lx* a, _Zero_then_variadic_args_t A_0) {
        ldo((io*)IdentitySetNode((DestroyerByte*)a));
        return a;
    }

    internal static unsafe ma* ZeroInitMapHead(ma* a, _Zero_then_variadic_args_t A_0) {
        kin((ir*)IdentityMapBase((ControlBlock*)a));
        return a;
    }

    internal static unsafe md* ZeroInitDequeHead(md* a, _Zero_then_variadic_args_t A_0) {
        kio((iv*)IdentityDequeBase((ControlBlockOwner*)a));
        return a;
    }

    internal static unsafe mf* ZeroInitVectorHead(mf* a, _Zero_then_variadic_args_t A_0) {
        lds((mg*)IdentityVectorBase((DagNodeAllocator*)a));
        return a;
    }

    /// <summary>
    /// Has no effect, and both range arguments are ignored.
    /// </summary>
    internal static unsafe void NoOpIntPair(pn* a, int* _First, int* _Last) { }

    /// <summary>
    /// Runs kyi on the same object viewed as vp and returns the original pointer.
    /// </summary>
    internal static unsafe vn* FinalizeVector(vn* a) {
        kyi((vp*)a);
        vn* b = a;
        return b;
    }

    /// <summary>
    /// Returns its argument unchanged, as do the other Identity helpers that follow.
    /// </summary>
    internal static unsafe DestroyerInt* IdentityListNode(DestroyerInt* a) => a;

    internal static unsafe DestroyerByte* IdentitySetNode(DestroyerByte* a) => a;

    internal static unsafe ControlBlock* IdentityMapBase(ControlBlock* a) => a;

    internal static unsafe ControlBlockOwner* IdentityDequeBase(ControlBlockOwner* a) => a;

    internal static unsafe DagNodeAllocator* IdentityVectorBase(DagNodeAllocator* a) => a;

    internal static unsafe ik* IdentityNodeBase(ik* _Val) {
        ik* a = _Val;
        return a;
    }

    internal static unsafe ir* IdentityRawBase(ir* _Val) {
        ir* a = _Val;
        return a;
    }

    internal static unsafe iv* IdentityIvBase(iv* _Val) {
        iv* a = _Val;
        return a;
    }

    internal static unsafe ElementIb* IdentityArgPtr(ElementIb* _Arg) {
        ElementIb* a = _Arg;
        return a;
    }

    /// <summary>
    /// Appends the address lad gives for b into a through lfm and returns a.
    /// </summary>
    internal static unsafe xc* AppendTupleItem(xc* a, ElementIb* b) {
        lfm(a, lad(b));
        xc* c = a;
        return c;
    }

    internal static unsafe vn* IdentityVectorArg(vn* _Arg) {
        vn* a = _Arg;
        return a;
    }

    internal static unsafe py* IdentityPyArg(py* _Arg) {
        py* a = _Arg;
        return a;
    }

    internal static unsafe pz* IdentityPzArg(pz* _Arg) {
        pz* a = _Arg;
        return a;
    }

    /// <summary>
    /// Returns the tag pointer unchanged, and both int** arguments are ignored.
    /// </summary>
    internal static unsafe _Really_trivial_ptr_iterator_tag* IdentityIterTag(_Really_trivial_ptr_iterator_tag* a, int** A_0, int** A_1) {
        _Really_trivial_ptr_iterator_tag* b = a;
        return b;
    }

    /// <summary>
    /// Only first, last and dest reach kex; the three trailing tag arguments are never read.
    /// </summary>
    internal static unsafe int* CopyIntsWithTags(int* _First, int* _Last, int* _Dest, ByteViewPu* __unnamed003, _Really_trivial_ptr_iterator_tag __unnamed004, bt __unnamed005) {
        int* a = kex(_First, _Last, _Dest);
        return a;
    }

    /// <summary>
    /// Forms a chain FinalizePy → FinalizeCyBase → lfe, and FinalizePz follows the same shape
    /// through lff.
    /// </summary>
    internal static unsafe py* FinalizePy(py* a) {
        FinalizeCyBase((cy*)a);
        py* b = a;
        return b;
    }

    internal static unsafe pz* FinalizePz(pz* a) {
        FinalizeCzBase((cz*)a);
        pz* b = a;
        return b;
    }

    internal static unsafe cy* FinalizeCyBase(cy* a) {
        lfe((qd*)a);
        cy* b = a;
        return b;
    }

    internal static unsafe cz* FinalizeCzBase(cz* a) {
        lff((qe*)a);
        cz* b = a;
        return b;
    }

    internal static unsafe int* IdentityIntPtr(int* _Arg) {
        int* a = _Arg;
        return a;
    }

    internal static unsafe vp* IdentityVpArg(vp* _Arg) {
        vp* a = _Arg;
        return a;
    }

    internal static unsafe cy* IdentityCyArg(cy* _Arg) {
        cy* a = _Arg;
        return a;
    }

    internal static unsafe cz* IdentityCzArg(cz* _Arg) {
        cz* a = _Arg;
        return a;
    }

    internal static unsafe xc* IdentityXcArg(xc* _Arg) {
        xc* a = _Arg;
        return a;
    }

    internal static unsafe vn* IdentityVnArg(vn* _Arg) {
        vn* a = _Arg;
        return a;
    }

    internal static unsafe vm* IdentityVmArg(vm* _Arg) {
        vm* a = _Arg;
        return a;
    }

    internal static unsafe vm* IdentityVmPtr(vm* _Arg) {
        vm* a = _Arg;
        return a;
    }

    internal static unsafe py* IdentityPyPtr(py* _Arg) {
        py* a = _Arg;
        return a;
    }

    internal static unsafe pz* IdentityPzPtr(pz* _Arg) {
        pz* a = _Arg;
        return a;
    }

    /// <summary>
    /// Does its work through lgj; FinalizeVnBase reaches here and FinalizeVmBase reaches the lgk
    /// counterpart.
    /// </summary>
    internal static unsafe vp* FinalizeVpBase(vp* a) {
        lgj((wl*)a);
        vp* b = a;
        return b;
    }

    internal static unsafe vq* FinalizeVqBase(vq* a) {
        lgk((wm*)a);
        vq* b = a;
        return b;
    }

    /// <summary>
    /// Converts the container and calls a constant helper that ignores the converted value.
    /// </summary>
    internal static unsafe ulong GetMaxSizeCc(cc* a) {
        ulong b = MaxSizeMbConst(hsz((HashNodeBase*)a));
        return b;
    }

    internal static unsafe ulong GetMaxSizeCd(cd* a) {
        ulong b = MaxSizeMeConst(hte((HashIterBase*)a));
        return b;
    }

    /// <summary>
    /// Returns this fixed value whatever argument it receives.
    /// </summary>
    internal static unsafe ulong MaxSizeMbConst(ControlBlock* A_0) => 384307168202282325ul;

    internal static unsafe ulong MaxSizeMeConst(ControlBlockOwner* A_0) => 329406144173384850ul;

    /// <summary>
    /// Returns the node unchanged; the container and the third argument are unused, as in
    /// PassNodeCc, PassNodeCa and PassNodeCb.
    /// </summary>
    internal static unsafe HashIterLink* PassNodeCd(cd* a, HashIterLink* _Node, ov* __unnamed001) {
        HashIterLink* b = _Node;
        return b;
    }

    internal static unsafe HashNodeLink* PassNodeCc(cc* a, HashNodeLink* _Node, ot* __unnamed001) {
        HashNodeLink* b = _Node;
        return b;
    }

    internal static unsafe ElementIb* IdentityIbArg(ElementIb* _Arg) {
        ElementIb* a = _Arg;
        return a;
    }

    internal static unsafe vn* FinalizeVnBase(vn* a) {
        FinalizeVpBase((vp*)a);
        vn* b = a;
        return b;
    }

    internal static unsafe ulong GetMaxSizeCa(ca* a) {
        ulong b = MaxSizeLuConst(hsp((TreeNodeBase*)a));
        return b;
    }

    internal static unsafe vm* FinalizeVmBase(vm* a) {
        FinalizeVqBase((vq*)a);
        vm* b = a;
        return b;
    }

    internal static unsafe ulong GetMaxSizeCb(cb* a) {
        ulong b = MaxSizeLyConst(hsu((TreeIterBase*)a));
        return b;
    }

    internal static unsafe ulong MaxSizeLuConst(DestroyerInt* A_0) => 329406144173384850ul;

    internal static unsafe ulong MaxSizeLyConst(DestroyerByte* A_0) => 329406144173384850ul;

    /// <summary>
    /// Stores the address lad returns into a's first 8 bytes and returns a.
    /// </summary>
    internal static unsafe xd* AssignAddressOfArg(xd* a, ElementIb* _Arg) {
        *(long*)a = (long)lad(_Arg);
        return a;
    }

    /// <summary>
    /// Builds default db and dc tag values and passes them to lho in the order c then b after the
    /// two values; the other ConstructPair helpers differ only in the callee.
    /// </summary>
    internal static unsafe IntAllocator* ConstructPairXo(IntAllocator* a, piecewise_construct_t __unnamed000, xc* _Val1, ReleasableEh* _Val2) {
        db b = default;
        dc c = default;
        lho(a, _Val1, _Val2, c, b);
        return a;
    }

    internal static unsafe TreeNodeLink* PassNodeCa(ca* a, TreeNodeLink* _Node, IntAllocator* __unnamed001) {
        TreeNodeLink* b = _Node;
        return b;
    }

    internal static unsafe ByteAllocator* ConstructPairOq(ByteAllocator* a, piecewise_construct_t __unnamed000, xc* _Val1, ReleasableEh* _Val2) {
        db b = default;
        dc c = default;
        lhp(a, _Val1, _Val2, c, b);
        return a;
    }

    internal static unsafe TreeIterLink* PassNodeCb(cb* a, TreeIterLink* _Node, ByteAllocator* __unnamed001) {
        TreeIterLink* b = _Node;
        return b;
    }

    internal static unsafe ot* ConstructPairOt(ot* a, piecewise_construct_t __unnamed000, xc* _Val1, ReleasableEh* _Val2) {
        db b = default;
        dc c = default;
        lhq(a, _Val1, _Val2, c, b);
        return a;
    }

    internal static unsafe ov* ConstructPairOv(ov* a, piecewise_construct_t __unnamed000, PointerHolderQt* _Val1, ReleasableEh* _Val2) {
        db b = default;
        dc c = default;
        lhr(a, _Val1, _Val2, c, b);
        return a;
    }

    internal static unsafe xc* IdentityXcPtr(xc* _Arg) {
        xc* a = _Arg;
        return a;
    }

    /// <summary>
    /// Reads the tuple's first 8 bytes as an element pointer and returns the address lad gives for
    /// it.
    /// </summary>
    internal static unsafe ElementIb* GetAddressOfTuple(xc* _Tuple) {
        ElementIb* a = lad((ElementIb*)*(long*)_Tuple);
        return a;
    }

    /// <summary>
    /// The 1e-7 tolerance is absolute, not relative. 1.00000005 and 1.0 compare equal, while 1e9
    /// and 1e9+1 do not.
    /// </summary>
    internal static unsafe bool ApproxEqual(CEC_GeometricCalculator* a, double Value1, double Value2) {
        bool b;
        if (fabs(Value1 - Value2) <= 1e-07) {
            b = true;
        }
        else {
            b = false;
        }
        return b;
    }

    /// <summary>
    /// A difference within tolerance counts as equal, so 0.99999995 against 1.0 yields true even
    /// though the first value is smaller.
    /// </summary>
    internal static unsafe bool ApproxGreaterOrEqual(CEC_GeometricCalculator* a, double Value1, double Value2) {
        bool b;
        if (fabs(Value1 - Value2) <= 1e-07 || Value1 > Value2) {
            b = true;
        }
        else {
            b = false;
        }
        return b;
    }

    /// <summary>
    /// Mirrors ApproxGreaterOrEqual, so 1.00000005 against 1.0 yields true.
    /// </summary>
    internal static unsafe bool ApproxLessOrEqual(CEC_GeometricCalculator* a, double Value1, double Value2) {
        bool b;
        if (fabs(Value1 - Value2) <= 1e-07 || Value1 < Value2) {
            b = true;
        }
        else {
            b = false;
        }
        return b;
    }

    /// <summary>
    /// Computes the remainder by repeated subtraction. For 7.5 and 2 it steps through 5.5 and 3.5
    /// to 1.5. Any Operand1 below Operand2, negatives included, comes back unchanged, so -3 and 2
    /// give -3.
    /// </summary>
    internal static unsafe double ModuloDouble(CEC_GeometricCalculator* a, double Operand1, double Operand2) {
        double b;
        if (Operand1 < Operand2) {
            b = Operand1;
        }
        else {
            // Runs one pass for each whole Operand2 removed, so 1e6 and 1 take a million passes.
            while (Operand1 >= Operand2) {
                Operand1 -= Operand2;
            }
            b = Operand1;
        }
        return b;
    }

    internal static unsafe double Distance3D(CEC_GeometricCalculator* a, CPoint3D* Point1, CPoint3D* Point2) {
        // Root of the summed squares of the lwj, lwl and lwn coordinate differences; points
        // differing by 3 and 4 in two of those give 5.
        double b = sqrt((lwj(Point1) - lwj(Point2)) * (lwj(Point1) - lwj(Point2)) + (lwl(Point1) - lwl(Point2)) * (lwl(Point1) - lwl(Point2)) + (lwn(Point1) - lwn(Point2)) * (lwn(Point1) - lwn(Point2)));
        return b;
    }

    /// <summary>
    /// Multiplies by 180 and divides by the pi literal, so an input of 3.14159265358979 gives 180.
    /// </summary>
    internal static unsafe double RadiansToDegrees(CEC_GeometricCalculator* a, double AngleinDegrees) => AngleinDegrees * 180.0 / 3.14159265358979;

    /// <summary>
    /// Multiplies by the pi literal and divides by 180, so 180 gives pi and 90 gives about 1.5708.
    /// </summary>
    internal static unsafe double DegreesToRadians(CEC_GeometricCalculator* a, double AngleinRadians) => AngleinRadians * 3.14159265358979 / 180.0;

    /// <summary>
    /// Uses 104 bytes per element, so position 2 is start + 208; the start comes from hmn, while
    /// GetEnvelopeNodeAt reads nep.
    /// </summary>
    internal static unsafe CEnvelopEntity* GetEnvelopeAt(Vector104* a, ulong _Pos) {
        CEnvelopEntity* b = (CEnvelopEntity*)(*(long*)hmn((Vector104Base*)a) + (long)(_Pos * 104ul));
        return b;
    }

    /// <summary>
    /// Calls hmp first and then hmt over the range from nep to neo. hmt must see the old end, so
    /// the end is set back to the start only afterwards, which leaves the count at zero.
    /// </summary>
    internal static unsafe void ResetEnvelopes(Vector104* a) {
        hmp((Vector104Base*)a);
        hmt(a, (CEnvelopEntity*)*(long*)nep((Vector104Base*)a), (CEnvelopEntity*)*(long*)neo((Vector104Base*)a));
        *(long*)neo((Vector104Base*)a) = *(long*)nep((Vector104Base*)a);
    }

    internal static unsafe void AddEnvelope(Vector104* a, CEnvelopEntity* _Val) => InsertEnvelope(a, _Val);

    /// <summary>
    /// When HasEnvelopes is true the value is built directly at the neo position; otherwise ljj
    /// receives that position and the value, and its result is not used.
    /// </summary>
    internal static unsafe void InsertEnvelope(Vector104* a, CEnvelopEntity* _Val) {
        if (HasEnvelopes(a)) {
            EmplaceEnvelopeBack(a, IdentityEnvelope(_Val));
        }
        else {
            CEnvelopEntity* c = ljj(a, (CEnvelopEntity*)*(long*)neo((Vector104Base*)a), IdentityEnvelope(_Val));
        }
    }

    /// <summary>
    /// Constructs at the current end before moving the end forward by one 104-byte element. Moving
    /// first would count a slot that holds no value yet.
    /// </summary>
    internal static unsafe void EmplaceEnvelopeBack(Vector104* a, CEnvelopEntity* _Val) {
        ConstructEnvelopeAt(neq((Vector104Base*)a), ifx((CEnvelopEntity*)*(long*)neo((Vector104Base*)a)), IdentityEnvelope(_Val));
        NoOpEnvelopeMove(a, (CEnvelopEntity*)*(long*)neo((Vector104Base*)a), (CEnvelopEntity*)*(long*)neo((Vector104Base*)a));
        CEnvelopEntity* c = (CEnvelopEntity*)*(long*)neo((Vector104Base*)a);
        CEnvelopEntity** h = neo((Vector104Base*)a);
        *(long*)h = *(long*)h + 104L;
    }

    internal static unsafe void NoOpEnvelopeMove(Vector104* a, CEnvelopEntity* _First, CEnvelopEntity* _Last) { }

    /// <summary>
    /// Returns true exactly when the addresses stored in the hvp and hmm fields differ.
    /// </summary>
    internal static unsafe bool HasEnvelopes(Vector104* a) {
        int c;
        if (*(long*)hvp((Vector104Base*)a) != *(long*)hmm((Vector104Base*)a)) {
            c = 1;
        }
        else {
            c = 0;
        }
        bool b = c != 0;
        return b;
    }

    internal static unsafe CEnvelopEntity* IdentityEnvelope(CEnvelopEntity* _Arg) {
        CEnvelopEntity* a = _Arg;
        return a;
    }

    internal static unsafe void ConstructEnvelopeAt(EnvelopAllocator* __unnamed000, CEnvelopEntity* _Ptr, CEnvelopEntity* _Args) {
        gxu((CEnvelopEntity*)@new(104ul, _Ptr), IdentityEnvelope(_Args));
    }

    /// <summary>
    /// Returns the position ljo reports, while the Discard variant calls jae and ignores its tag
    /// argument.
    /// </summary>
    internal static unsafe CEnvelopEntity* CopyEnvelopeRange(Vector104* a, CEnvelopEntity* _First, CEnvelopEntity* _Last, CEnvelopEntity* _Dest) {
        CEnvelopEntity* b = ljo(_First, _Last, _Dest, neq((Vector104Base*)a));
        return b;
    }

    internal static unsafe void CopyEnvelopeRangeDiscard(Vector104* a, CEnvelopEntity* _First, CEnvelopEntity* _Last, CEnvelopEntity* _Dest, IteratorCategoryTag __unnamed003) => jae(_First, _Last, _Dest, neq((Vector104Base*)a));

    internal static unsafe CEnvelopEntity* IdentityEnvelopeArg(CEnvelopEntity* _Arg) {
        CEnvelopEntity* a = _Arg;
        return a;
    }

    internal static unsafe CEnvelopEntity* IdentityEnvelopeCopy(CEnvelopEntity* _Arg) {
        CEnvelopEntity* a = _Arg;
        return a;
    }

    internal static unsafe void ConstructEnvelopeCopy(EnvelopAllocator* __unnamed000, CEnvelopEntity* _Ptr, CEnvelopEntity* _Args) {
        gxu((CEnvelopEntity*)@new(104ul, _Ptr), IdentityEnvelopeCopy(_Args));
    }

    /// <summary>
    /// An exponent of 2 multiplies directly, so (3, 2) gives 9; every other exponent goes through
    /// pow, so (2, -1) gives 0.5.
    /// </summary>
    internal static double PowerInt(double _Xx, int _Yx) {
        double a;
        if (_Yx == 2) {
            a = _Xx * _Xx;
        }
        else {
            a = pow(_Xx, (double)(_Yx));
        }
        return a;
    }

    internal static unsafe void NoOpFootprintFill(CFootprints* a, CEnvelop* envelop, DoubleVector* EnvelopDetails) { }

    /// <summary>
    /// Uses the same 104-byte stride as GetEnvelopeAt but takes the start from nep.
    /// </summary>
    internal static unsafe CEnvelopEntity* GetEnvelopeNodeAt(Vector104* a, ulong _Pos) {
        CEnvelopEntity* b = (CEnvelopEntity*)(*(long*)nep((Vector104Base*)a) + (long)(_Pos * 104ul));
        return b;
    }

    internal static unsafe M2MUtility* IdentityUtility(M2MUtility* a) => a;

    internal static unsafe void NoOpUtility(M2MUtility* a) { }

    /// <summary>
    /// Keeps only the low 8 bits as a signed value, so 200 becomes -56.
    /// </summary>
    internal static unsafe sbyte ToSignedChar(int* _Meta) {
        sbyte a = (sbyte)(*_Meta);
        return a;
    }

    /// <summary>
    /// Reading through byte makes the result range 0 to 255, so -56 becomes 200.
    /// </summary>
    internal static unsafe int ToUnsignedInt(sbyte* _Ch) {
        int a = (byte)(*_Ch);
        return a;
    }

    internal static unsafe bool CharEquals(int* _Left, int* _Right) {
        int b;
        if (*_Left == *_Right) {
            b = 1;
        }
        else {
            b = 0;
        }
        bool a = b != 0;
        return a;
    }

    /// <summary>
    /// GetEofValue is -1, and since that is not 0 an input of -1 maps to 0. Every other value
    /// passes through, so 65 stays 65.
    /// </summary>
    internal static unsafe int NormalizeEof(int* _Meta) {
        int a;
        if (*_Meta != GetEofValue()) {
            a = *_Meta;
        }
        else {
            int c;
            if (GetEofValue() == 0) {
                c = 1;
            }
            else {
                c = 0;
            }
            a = c;
        }
        int b = a;
        return b;
    }

    internal static int GetEofValue() {
        int a = -1;
        return a;
    }

    /// <summary>
    /// fgetc returning -1 means no byte was read. *_Byte is written only on success, so the
    /// caller's old value survives a failed read.
    /// </summary>
    internal static unsafe bool ReadByte(sbyte* _Byte, _iobuf* _File) {
        bool a;
        int b = fgetc(_File);
        if (b == -1) {
            a = false;
        }
        else {
            *_Byte = (sbyte)(b);
            a = true;
        }
        return a;
    }

    /// <summary>
    /// Returns true unless fputc reports -1.
    /// </summary>
    internal static unsafe bool WriteByte(sbyte _Byte, _iobuf* _File) {
        int b;
        if (fputc(_Byte, _File) != -1) {
            b = 1;
        }
        else {
            b = 0;
        }
        bool a = b != 0;
        return a;
    }

    /// <summary>
    /// Casting through byte first means an sbyte of -1 is pushed back as 255 rather than as the -1
    /// result value.
    /// </summary>
    internal static unsafe bool UngetByte(sbyte* _Byte, _iobuf* _File) {
        int b;
        if (ungetc((byte)(*_Byte), _File) != -1) {
            b = 1;
        }
        else {
            b = 0;
        }
        bool a = b != 0;
        return a;
    }

    internal static unsafe void NoOpManifold(CManifold* a) { }

    /// <summary>
    /// Returns 0.0 regardless of the object, which is never read.
    /// </summary>
    internal static unsafe double ZeroManifoldValue(CManifold* a) {
        double b = 0.0;
        return b;
    }

    /// <summary>
    /// Returns the negation of IterEquals.
    /// </summary>
    internal static unsafe bool NotEqualIterator(xl* a, xl* _Right) {
        int c;
        if (!IterEquals(a, _Right)) {
            c = 1;
        }
        else {
            c = 0;
        }
        bool b = c != 0;
        return b;
    }

    /// <summary>
    /// Points 32 bytes past the node stored in the iterator, and CopyIterValue passes that address
    /// through unchanged.
    /// </summary>
    internal static unsafe xm* GetIteratorNodeHandle(xl* a) {
        xm* b = CopyIterValue(GetIterValueAddr(a));
        return b;
    }

    /// <summary>
    /// Clears the stored node pointer to zero, leaving the iterator equal only to other zeroed
    /// iterators.
    /// </summary>
    internal static unsafe xl* ResetIterator(xl* a) {
        ResetIteratorHandle((xr*)a);
        return a;
    }

    /// <summary>
    /// Reads the list head's first 8 bytes as the node pointer and binds _Pnode to that node and to
    /// the head itself.
    /// </summary>
    internal static unsafe xl* AssignIteratorFromList(xn* a, xl* _Pnode) {
        xt* b = GetListHead((xu*)a);
        ResetIteratorWithNode(_Pnode, (xs*)*(long*)b, IdentityList(b));
        xl* h = _Pnode;
        return h;
    }

    /// <summary>
    /// Uses 32 bytes per element, so position 4 is start + 128.
    /// </summary>
    internal static unsafe CSLRatio* GetRatioAt(CopyAllocatorEt* a, ulong _Pos) {
        CSLRatio* b = (CSLRatio*)(*(long*)ncp((AllocatorBaseHk*)a) + (long)(_Pos * 32ul));
        return b;
    }

    /// <summary>
    /// Gets the value address 32 bytes into the node, like GetIteratorNodeHandle, but passes it
    /// through ilr rather than an identity.
    /// </summary>
    internal static unsafe PointAllocator* GetHandleNode(lh* a) {
        PointAllocator* b = CopyIterPointer(GetNodeValueAddr(a));
        return b;
    }

    internal static unsafe lh* ResetBlock(lh* a) {
        ResetNodeHandle((bx*)a);
        return a;
    }

    /// <summary>
    /// Uses 144 bytes per element, so position 1 is start + 144.
    /// </summary>
    internal static unsafe FootprintNode* GetFootprintNodeAt(Vector144* a, ulong _Pos) {
        FootprintNode* b = (FootprintNode*)(*(long*)nde((Vector144Base*)a) + (long)(_Pos * 144ul));
        return b;
    }

    /// <summary>
    /// Uses 1408 bytes per element, so position 2 is start + 2816.
    /// </summary>
    internal static unsafe CFootPrint* GetFootPrintAt(Vector1408* a, ulong _Pos) {
        CFootPrint* b = (CFootPrint*)(*(long*)hkx((Vector1408Base*)a) + (long)(_Pos * 1408ul));
        return b;
    }

    /// <summary>
    /// Uses 1416 bytes per element, so position 2 is start + 2832.
    /// </summary>
    internal static unsafe CCavity* GetCavityAt(Vector1416* a, ulong _Pos) {
        CCavity* b = (CCavity*)(*(long*)hlg((Vector1416Base*)a) + (long)(_Pos * 1416ul));
        return b;
    }

    /// <summary>
    /// Follows the same order as ResetEnvelopes: hlj, then hln over nec to neb, and only then is
    /// the end set back to the start.
    /// </summary>
    internal static unsafe void ClearCavities(Vector1416* a) {
        hlj((Vector1416Base*)a);
        hln(a, (CCavity*)*(long*)nec((Vector1416Base*)a), (CCavity*)*(long*)neb((Vector1416Base*)a));
        *(long*)neb((Vector1416Base*)a) = *(long*)nec((Vector1416Base*)a);
    }

    internal static unsafe void AddCavity(Vector1416* a, CCavity* _Val) => InsertCavityCheck(a, _Val);

    /// <summary>
    /// When CavityFull is true, meaning the hup and hlf addresses differ, the value is built at the
    /// end in place; otherwise lsf handles it.
    /// </summary>
    internal static unsafe void InsertCavityCheck(Vector1416* a, CCavity* _Val) {
        if (CavityFull(a)) {
            EmplaceCavityBack(a, IdentityCavity2(_Val));
        }
        else {
            CCavity* c = lsf(a, (CCavity*)*(long*)neb((Vector1416Base*)a), IdentityCavity2(_Val));
        }
    }

    /// <summary>
    /// Constructs at the neb position first and then advances neb by one 1416-byte element.
    /// </summary>
    internal static unsafe void EmplaceCavityBack(Vector1416* a, CCavity* _Val) {
        EmplaceCavityAt(nee((Vector1416Base*)a), iff((CCavity*)*(long*)neb((Vector1416Base*)a)), IdentityCavity2(_Val));
        NoOpCavityFlag(a, (CCavity*)*(long*)neb((Vector1416Base*)a), (CCavity*)*(long*)neb((Vector1416Base*)a));
        CCavity* c = (CCavity*)*(long*)neb((Vector1416Base*)a);
        CCavity** h = neb((Vector1416Base*)a);
        *(long*)h = *(long*)h + 1416L;
    }

    /// <summary>
    /// Uses 32 bytes per element, so position 3 is start + 96.
    /// </summary>
    internal static unsafe DoubleVector* GetStrAt(Vector32* a, ulong _Pos) {
        DoubleVector* b = (DoubleVector*)(*(long*)nfc((Vector32Base*)a) + (long)(_Pos * 32ul));
        return b;
    }

    internal static unsafe sbyte* GetCStr(DoubleVector* a) {
        sbyte* b = hnw(hny((gs*)a));
        return b;
    }

    /// <summary>
    /// Passes the character pointer from GetCStr, together with mode and protection unchanged, to
    /// lpb.
    /// </summary>
    internal static unsafe void OpenStringMode(xj* a, DoubleVector* _Str, int _Mode, int _Prot) => lpb(a, GetCStr(_Str), _Mode, _Prot);

    /// <summary>
    /// Converts the locale with lsi and applies it through lqv.
    /// </summary>
    internal static unsafe void ImbueLocale(xo* a, locale* _Loc) => lqv(a, lsi(_Loc));

    internal static unsafe PointAllocator* CopyIterPointer(PointAllocator* _Val) {
        PointAllocator* a = ilr(_Val);
        return a;
    }

    internal static unsafe xm* CopyIterValue(xm* _Val) {
        xm* a = IdentityVal(_Val);
        return a;
    }

    internal static unsafe xr* ResetIteratorHandle(xr* a) {
        *(long*)a = 0L;
        return a;
    }

    /// <summary>
    /// Only the first 8 bytes, the node pointer, are compared, and the bound list is not checked.
    /// </summary>
    internal static unsafe bool IterEquals(xl* a, xl* _Right) {
        int c;
        if (*(long*)a == *(long*)_Right) {
            c = 1;
        }
        else {
            c = 0;
        }
        bool b = c != 0;
        return b;
    }

    /// <summary>
    /// Gives the value address as the stored node address plus 32 bytes; GetNodeFromBase uses the
    /// same offset.
    /// </summary>
    internal static unsafe xm* GetIterValueAddr(xl* a) {
        xm* b = (xm*)(*(long*)a + 32L);
        return b;
    }

    internal static unsafe xl* ResetIteratorWithNode(xl* a, xs* _Pnode, xt* _Plist) {
        InitIteratorWithNode((xr*)a, _Pnode, _Plist);
        return a;
    }

    internal static unsafe xt* GetListHead(xu* a) {
        xt* b = CastToXt(CastToXw((xv*)a));
        return b;
    }

    internal static unsafe ht* GetTreeHeader(xu* a) {
        ht* b = CastToHt((xv*)a);
        return b;
    }

    /// <summary>
    /// Uses lsk to produce the node for the key and binds b to that node and to the list head.
    /// </summary>
    internal static unsafe xl* ReassignKeyedNode(xn* a, xl* b, DoubleVector* _Keyval) {
        ResetIteratorWithNode(b, lsk(a, _Keyval), IdentityList(GetListHead((xu*)a)));
        xl* c = b;
        return c;
    }

    internal static unsafe bx* ResetNodeHandle(bx* a) {
        ResetNodeBase((nx*)a);
        return a;
    }

    internal static unsafe PointAllocator* GetNodeValueAddr(lh* a) {
        PointAllocator* b = GetNodeFromBase((bx*)a);
        return b;
    }

    /// <summary>
    /// Passes b, the node lsl gives for the key, and the header from ikm(hqu(a)) to hyk, then
    /// returns b.
    /// </summary>
    internal static unsafe lh* ReassignKeyedNodeLh(bz* a, lh* b, DoubleVector* _Keyval) {
        hyk(b, lsl(a, _Keyval), ikm(hqu((SetNodeBase*)a)));
        lh* c = b;
        return c;
    }

    internal static unsafe bool KeyEquals(ht* a, DoubleVector* _Left, DoubleVector* _Right) {
        bool b = lsm(_Left, _Right);
        return b;
    }

    internal static unsafe void NoOpCavityFlag(Vector1416* a, CCavity* A_0, CCavity* A_1) { }

    internal static unsafe bool CavityFull(Vector1416* a) {
        int c;
        if (*(long*)hup((Vector1416Base*)a) != *(long*)hlf((Vector1416Base*)a)) {
            c = 1;
        }
        else {
            c = 0;
        }
        bool b = c != 0;
        return b;
    }

    internal static unsafe AllocatorDy* IdentityAllocator(AllocatorDy* a, AllocatorDy* _Al) {
        AllocatorDy* b = a;
        return b;
    }

    internal static unsafe sbyte* GetStringData(DoubleVector* a) {
        sbyte* b = hnw(hny((gs*)a));
        return b;
    }

    internal static unsafe xw* CastToXw(xv* a) {
        xw* b = (xw*)a;
        return b;
    }

    internal static unsafe ht* CastToHt(xv* a) {
        ht* b = (ht*)a;
        return b;
    }

    internal static unsafe xt* CastToXt(xw* a) {
        xt* b = (xt*)a;
        return b;
    }

    /// <summary>
    /// Stores the node pointer in the first 8 bytes before gut binds the same handle, viewed as
    /// _Iterator_base0, to the list.
    /// </summary>
    internal static unsafe xr* InitIteratorWithNode(xr* a, xs* _Pnode, xt* _Plist) {
        *(long*)a = (long)_Pnode;
        gut((_Iterator_base0*)a, _Plist);
        return a;
    }

    internal static unsafe DoubleVector* GetKeyFromValue(xn* a, xm* _Val) {
        DoubleVector* b = lsq(_Val);
        return b;
    }

    internal static unsafe nx* ResetNodeBase(nx* a) {
        *(long*)a = 0L;
        return a;
    }

    /// <summary>
    /// Gives the value address as the stored node address plus 32 bytes, read from the handle's
    /// first 8 bytes.
    /// </summary>
    internal static unsafe PointAllocator* GetNodeFromBase(bx* a) {
        PointAllocator* b = (PointAllocator*)(*(long*)a + 32L);
        return b;
    }

    internal static unsafe DoubleVector* GetValueFromNode(bz* a, PointAllocator* _Val) {
        DoubleVector* b = lsr(_Val);
        return b;
    }

    internal static unsafe sbyte* GetBuffer(xy* a) {
        sbyte* b = GetRawBuffer((xz*)a);
        return b;
    }

    /// <summary>
    /// Obtains the container c through lso(nff(a)) and points view b at lss(nfe(c)), recording c as
    /// its container.
    /// </summary>
    internal static unsafe xy* AssignStringFromSource(DoubleVector* a, xy* b) {
        ha* c = lso(nff((gs*)a));
        AssignStringView(b, lss(nfe(c)), (_Container_base0*)c);
        xy* h = b;
        return h;
    }

    internal static unsafe sbyte* GetRawBuffer(xz* a) {
        sbyte* b = (sbyte*)*(long*)a;
        return b;
    }

    internal static unsafe xy* AssignStringView(xy* a, sbyte* _Parg, _Container_base0* _Pstring) {
        InitStringView((xz*)a, _Parg, _Pstring);
        return a;
    }

    /// <summary>
    /// Follows the same two-step order as InitIteratorWithNode, storing the character pointer and
    /// then registering the container through gut.
    /// </summary>
    internal static unsafe xz* InitStringView(xz* a, sbyte* _Parg, _Container_base0* _Pstring) {
        *(long*)a = (long)_Parg;
        gut((_Iterator_base0*)a, _Pstring);
        return a;
    }

    /// <summary>
    /// Reads the object's first 4 bytes as an int, as ReadIntAtOd does for od.
    /// </summary>
    internal static unsafe int ReadIntAt(ob* a) {
        int b = *(int*)a;
        return b;
    }

    internal static unsafe int ReadIntAtOd(od* a) {
        int b = *(int*)a;
        return b;
    }

    /// <summary>
    /// Passes the character data and the length from lqn to lty, and returns the stream lty gives
    /// back.
    /// </summary>
    internal static unsafe gl* WriteString(gl* _Ostr, DoubleVector* _Str) {
        gl* a = lty(_Ostr, GetStringData(_Str), lqn(_Str));
        return a;
    }

    internal static unsafe bool StringEquals(DoubleVector* _Left, DoubleVector* _Right) {
        bool a = knj(_Left, _Right);
        return a;
    }

    internal static unsafe xt* IdentityList(xt* _Val) {
        xt* a = _Val;
        return a;
    }

    /// <summary>
    /// ltz fills b for the key, and b is returned for chaining.
    /// </summary>
    internal static unsafe ya* InsertKeyedNode(ek* a, ya* b, DoubleVector* _Keyval) {
        ltz(a, b, _Keyval);
        ya* c = b;
        return c;
    }

    internal static unsafe CCavity* IdentityCavity2(CCavity* _Arg) {
        CCavity* a = _Arg;
        return a;
    }

    internal static unsafe void EmplaceCavityAt(CavityAllocator* __unnamed000, CCavity* _Ptr, CCavity* _Args) => gxz((CCavity*)@new(1416ul, _Ptr), IdentityCavity2(_Args));

    /// <summary>
    /// Passes a default tag value and the allocator converted by lub into luc, then returns a.
    /// </summary>
    internal static unsafe Vector32Base* ConstructAllocatorSlot(Vector32Base* a, AllocatorDy* _Al) {
        _One_then_variadic_args_t b = default;
        luc((ne*)a, b, lub(_Al));
        return a;
    }

    internal static unsafe xm* IdentityVal(xm* _Val) {
        xm* a = _Val;
        return a;
    }
}
