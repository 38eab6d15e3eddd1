/*
 * Static helpers that read and write native MFC, ATL, COM and standard-library objects through raw
 * pointers at fixed byte offsets, so every field access assumes a 32-bit layout with 4-byte
 * pointers. They fall into a few groups: variant-to-integer conversion, and
 * destroy-then-optionally-free wrappers. There are also COM interface slots whose accessors raise
 * a COM error on null, and conversion buffers that use inline storage up to 128 bytes before
 * falling back to malloc. The rest cover a wide string with small-buffer storage, an int vector
 * and an event list kept as raw words and linked nodes, and a GCHandle word that lets native
 * memory refer to a managed IPinpoint. Each native object must be set up by its Construct or
 * Allocate helper before its getters run. Heap-backed ones must be released by their matching
 * Destruct, Tidy or Free helper.
 */
using Microsoft.VisualC;
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;
using TEMS.DataModel.DataConvert;
using TEMS.DataModel.Think;
using TEMS.Domain;
using TEMS.Domain.Addition;
using TEMS.Domain.Enum;
using TEMS.Domain.FactorySite;
using TEMS.Domain.Pactl;
using TEMS.Domain.Schedule;
using TEMS.Domain.SignalInfo;

internal unsafe partial class Module1
{
    /// <summary>
    /// Writes 0 to result before looking at the tag, so a caller always sees 0 when false comes
    /// back. Only four tag values convert; any other tag leaves result at 0 and returns false. The
    /// provider argument is never read.
    /// </summary>
    internal static unsafe bool GetIntFromVariant(DataProvider* provider, tagVARIANT* variant, int* result)
    {
        bool converted = false;
        *result = 0;
        // The payload follows the 2-byte type tag and three reserved 16-bit words, which puts it 8
        // bytes in.
        byte* data = (byte*)variant + 8;
        switch (*(ushort*)variant)
        {
            case 2: // VT_I2
                *result = *(short*)data;
                converted = true;
                break;
            case 3: // VT_I4
                *result = *(int*)data;
                converted = true;
                break;
            case 5: // VT_R8
                // A double outside the int range is refused instead of cast. Inside the range the
                // cast truncates toward zero, so 3.9 gives 3 and -3.9 gives -3.
                if (*(double*)data >= -2147483648.0 && *(double*)data <= 2147483647.0)
                {
                    *result = (int)(*(double*)data);
                    converted = true;
                }
                break;
            // The unsigned byte widens without sign extension, so a stored 255 yields 255.
            case 17: // VT_UI1
                *result = *data;
                converted = true;
                break;
        }
        return converted;
    }

    /// <summary>
    /// The event is always destroyed, but its memory is freed only when bit 0 of flags is set, so
    /// flags 0 suits an event living in storage owned elsewhere. The same pointer is returned
    /// either way and must not be dereferenced after a free.
    /// </summary>
    internal static unsafe void* DeleteEvent(DataProvider.Event* evt, uint flags)
    {
        DestructEvent(evt);
        if ((flags & 1u) != 0u)
        {
            delete((void*)evt);
        }
        return (void*)evt;
    }

    /// <summary>
    /// Same flag rule as DeleteEvent, with bej called as the destruction step before the optional
    /// free.
    /// </summary>
    internal static unsafe void* DeleteSystem(DataProvider.SystemList.System* system, uint flags)
    {
        bej(system);
        if ((flags & 1u) != 0u)
        {
            delete((void*)system);
        }
        return (void*)system;
    }

    /// <summary>
    /// No destruction step runs before the optional free; DestructInfoElement has an empty body, so
    /// there is nothing to call.
    /// </summary>
    internal static unsafe void* DeleteInfoElement(DataProvider.SystemList.System.Ie* element, uint flags)
    {
        if ((flags & 1u) != 0u)
        {
            delete((void*)element);
        }
        return (void*)element;
    }

    /// <summary>
    /// The server names live in a StringArray embedded 20 bytes into the system. This hands it to
    /// bow with start 0 and count -1, the same call RemoveAllStrings makes for a whole array.
    /// </summary>
    internal static unsafe void RemoveAllServerNames(DataProvider.SystemList.System* system)
    {
        bow((StringArray*)((byte*)system + 20), 0, -1);
    }

    /// <summary>
    /// Reads the count of that embedded array: its base at 20 plus the array's own count field at 8
    /// gives offset 28, matching GetStringArraySize.
    /// </summary>
    internal static unsafe int GetServerCount(DataProvider.SystemList.System* system)
    {
        return *(int*)((byte*)system + 28);
    }

    /// <summary>
    /// A negative pos, or one not below the count, returns without touching strServerName.
    /// Otherwise the entry address is the data pointer stored at offset 24 plus 4 bytes per entry,
    /// so pos 2 is 8 bytes in. That entry and strServerName are then passed to cer.
    /// </summary>
    internal static unsafe void GetServerName(DataProvider.SystemList.System* system, int pos, ATL.CString* strServerName)
    {
        if (pos >= 0 && pos < *(int*)((byte*)system + 28))
        {
            if (pos < *(int*)((byte*)system + 28))
            {
                cer(strServerName, (ATL.CString*)(pos * 4 + *(int*)((byte*)system + 24)));
            }
            else
            {
                AfxThrowInvalidArgException();
            }
        }
    }

    /// <summary>
    /// Zeroes the three 4-byte fields of an info element so it starts in a known state.
    /// </summary>
    internal static unsafe DataProvider.SystemList.System.Ie* ConstructInfoElement(DataProvider.SystemList.System.Ie* element)
    {
        *(int*)element = 0;
        *(int*)((byte*)element + 4) = 0;
        *(int*)((byte*)element + 8) = 0;
        return element;
    }

    internal static unsafe void DestructInfoElement(DataProvider.SystemList.System.Ie* element)
    {
    }

    /// <summary>
    /// The event's first member is treated as a CString, so ceq receives the event address itself.
    /// </summary>
    internal static unsafe void DestructEvent(DataProvider.Event* evt)
    {
        ceq((ATL.CString*)evt);
    }

    /// <summary>
    /// True only when all five interface slots, at offsets 152, 84, 76, 72 and 88, are non-zero.
    /// The &amp;&amp; chain stops at the first zero slot.
    /// </summary>
    internal static unsafe bool HasAllInterfaces(DataProvider* provider)
    {
        byte* p = (byte*)provider;
        return *(int*)(p + 152) != 0
            && *(int*)(p + 84) != 0
            && *(int*)(p + 76) != 0
            && *(int*)(p + 72) != 0
            && *(int*)(p + 88) != 0;
    }

    /// <summary>
    /// A CharBuffer keeps its data pointer in the first word and inline storage from offset 4. When
    /// the pointer equals that inline address nothing was allocated, so only a pointer elsewhere is
    /// freed.
    /// </summary>
    internal static unsafe void DestructCharBuffer(ATL.CharBuffer* buffer)
    {
        if (*(int*)buffer != (int)((byte*)buffer + 4))
        {
            FreeCharBufferHeap(buffer);
        }
    }

    /// <summary>
    /// Meaningful only after an Allocate method has set the pointer word.
    /// </summary>
    internal static unsafe sbyte* GetCharBuffer(ATL.CharBuffer* buffer)
    {
        return (sbyte*)*(int*)buffer;
    }

    /// <summary>
    /// One byte per element. Up to 128 bytes the buffer points at its own inline storage; above
    /// that, malloc supplies the memory. So 128 elements stay inline and 129 allocate 129 bytes on
    /// the heap.
    /// </summary>
    internal static unsafe sbyte* AllocateCharBuffer(ATL.CharBuffer* buffer, uint nElements)
    {
        uint size = 0u;
        ulong bytes = nElements;
        if (bytes <= 4294967295ul)
        {
            size = (uint)bytes;
        }
        else
        {
            AtlThrow(-2147024362);
        }
        if (size > 128u)
        {
            AllocateCharBufferOnHeap(buffer, size);
        }
        else
        {
            *(int*)buffer = (int)((byte*)buffer + 4);
        }
        return (sbyte*)*(int*)buffer;
    }

    /// <summary>
    /// Same inline-versus-heap test as DestructCharBuffer, applied to the wide buffer.
    /// </summary>
    internal static unsafe void DestructWideBuffer(ATL.WideBuffer* buffer)
    {
        if (*(int*)buffer != (int)((byte*)buffer + 4))
        {
            FreeWideBufferHeap(buffer);
        }
    }

    internal static unsafe char* GetWideBuffer(ATL.WideBuffer* buffer)
    {
        return (char*)*(int*)buffer;
    }

    /// <summary>
    /// Two bytes per element, computed in 64 bits so that a count above 2147483647 reaches AtlThrow
    /// instead of wrapping. 64 elements need 128 bytes and stay inline; 65 need 130 bytes and go to
    /// the heap.
    /// </summary>
    internal static unsafe char* AllocateWideBuffer(ATL.WideBuffer* buffer, uint nElements)
    {
        uint size = 0u;
        ulong bytes = nElements * 2ul;
        if (bytes <= 4294967295ul)
        {
            size = (uint)bytes;
        }
        else
        {
            AtlThrow(-2147024362);
        }
        if (size > 128u)
        {
            AllocateWideBufferOnHeap(buffer, size);
        }
        else
        {
            *(int*)buffer = (int)((byte*)buffer + 4);
        }
        return (char*)*(int*)buffer;
    }

    /// <summary>
    /// Returns whether cew gives a non-zero value for the CString and the narrow string.
    /// </summary>
    internal static unsafe bool StringNotEquals(ATL.CString* str1, sbyte* psz2)
    {
        return cew(str1, psz2) != 0;
    }

    /// <summary>
    /// Puts the target into the empty small-buffer state before copying. The capacity word at 20
    /// becomes 7, the size word at 16 becomes 0, and the first character becomes a terminator. Only
    /// then is biu given right, start 0 and count uint.MaxValue.
    /// </summary>
    internal static unsafe std.WString* CopyConstructWString(std.WString* str, std.WString* right)
    {
        *(int*)((byte*)str + 20) = 7;
        *(int*)((byte*)str + 16) = 0;
        *(short*)str = 0;
        biu(str, right, 0u, uint.MaxValue);
        return str;
    }

    /// <summary>
    /// A capacity of 8 or more means the characters are on the heap and the first word points to
    /// them, so that block is deleted. With 7 or less, the characters sit inline in the first 16
    /// bytes and nothing is freed. The string is then reset to the same empty state
    /// CopyConstructWString starts from.
    /// </summary>
    internal static unsafe void TidyWString(std.WString* str)
    {
        if (8u <= (uint)*(int*)((byte*)str + 20))
        {
            delete((void*)*(int*)str);
        }
        *(int*)((byte*)str + 20) = 7;
        *(int*)((byte*)str + 16) = 0;
        *(short*)str = 0;
    }

    /// <summary>
    /// The size counts characters, not bytes, and leaves out the terminator that SetWStringEnd
    /// writes after the last one.
    /// </summary>
    internal static unsafe uint GetWStringLength(std.WString* str)
    {
        return (uint)*(int*)((byte*)str + 16);
    }

    /// <summary>
    /// Like the other interface-slot constructors taking nullValue, this stores null first and then
    /// accepts only a literal null. A non-zero nullValue goes to _com_issue_error after the slot is
    /// already zeroed.
    /// </summary>
    internal static unsafe fd* ConstructFdPtr(fd* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe MessageProviderPtr* ConstructMessageProviderPtr(MessageProviderPtr* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    /// <summary>
    /// A null slot raises a COM error instead of returning null. A caller that may hold null should
    /// test with MessageProviderPtrNotEqualsNull or MessageProviderPtrEqualsNull first.
    /// </summary>
    internal static unsafe mp.IEEMessageProvider* GetMessageProvider(MessageProviderPtr* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (mp.IEEMessageProvider*)value;
    }

    /// <summary>
    /// nullValue only confirms that the comparison is against null; the result depends solely on
    /// whether the slot is set.
    /// </summary>
    internal static unsafe bool MessageProviderPtrNotEqualsNull(MessageProviderPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe ProfilePtr* ConstructProfilePtr(ProfilePtr* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe tc.IEEProfile* GetProfile(ProfilePtr* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (tc.IEEProfile*)value;
    }

    internal static unsafe bool ProfilePtrNotEqualsNull(ProfilePtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    /// <summary>
    /// Takes no nullValue and cannot raise an error; it only clears the slot.
    /// </summary>
    internal static unsafe StatDataPtr* ConstructStatDataPtr(StatDataPtr* ptr)
    {
        *(int*)ptr = 0;
        return ptr;
    }

    /// <summary>
    /// Unlike GetProfile or GetMessageProvider, this returns the slot as stored, so the result may
    /// be null.
    /// </summary>
    internal static unsafe sd.IEEStatData* GetStatData(StatDataPtr* ptr)
    {
        return (sd.IEEStatData*)*(int*)ptr;
    }

    internal static unsafe bool StatDataPtrNotEqualsNull(StatDataPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe CellNameToolPtr* ConstructCellNameToolPtr(CellNameToolPtr* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe cnt.IEECellNameTool* GetCellNameTool(CellNameToolPtr* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (cnt.IEECellNameTool*)value;
    }

    internal static unsafe bool CellNameToolPtrNotEqualsNull(CellNameToolPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe AttributeHandlerPtr* ConstructAttributeHandlerPtr(AttributeHandlerPtr* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe atrh.IEEAttributeHandler* GetAttributeHandler(AttributeHandlerPtr* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (atrh.IEEAttributeHandler*)value;
    }

    internal static unsafe bool AttributeHandlerPtrNotEqualsNull(AttributeHandlerPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe MsgPtr* ConstructMsgPtr(MsgPtr* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe bool MsgPtrNotEqualsNull(MsgPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    /// <summary>
    /// Gives out the address of the slot itself so a callee can write an interface pointer into it.
    /// Nothing here releases an interface already held in the slot.
    /// </summary>
    internal static unsafe IMsg** GetMsgAddress(MsgPtr* ptr)
    {
        return (IMsg**)ptr;
    }

    internal static unsafe EnumUnknownPtr* ConstructEnumUnknownPtr(EnumUnknownPtr* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    /// <summary>
    /// Returns null without any error, unlike GetEnumUnknown below.
    /// </summary>
    internal static unsafe IEnumUnknown* GetEnumUnknownRaw(EnumUnknownPtr* ptr)
    {
        return (IEnumUnknown*)*(int*)ptr;
    }

    internal static unsafe IEnumUnknown* GetEnumUnknown(EnumUnknownPtr* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (IEnumUnknown*)value;
    }

    /// <summary>
    /// Same test as EnumUnknownPtrNotEqualsNull, without the nullValue argument.
    /// </summary>
    internal static unsafe bool EnumUnknownPtrIsValid(EnumUnknownPtr* ptr)
    {
        return *(int*)ptr != 0;
    }

    internal static unsafe bool EnumUnknownPtrNotEqualsNull(EnumUnknownPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    /// <summary>
    /// The event map is reinterpreted as a CMapStringToPtr, so events are keyed by narrow string
    /// and the found pointer lands in rValue. The int returned is whatever that lookup returns.
    /// </summary>
    internal static unsafe int LookupEvent(EventMap* map, sbyte* key, DataProvider.Event** rValue)
    {
        return CMapStringToPtrLookup((CMapStringToPtr*)map, key, (void**)rValue);
    }

    /// <summary>
    /// Passes the map, the position and both output slots to CMapStringToPtrGetNextAssoc; the map
    /// must share the CMapStringToPtr layout for this cast to hold.
    /// </summary>
    internal static unsafe void GetNextEvent(EventMap* map, __POSITION** rPosition, ATL.CString* rKey, DataProvider.Event** rValue)
    {
        CMapStringToPtrGetNextAssoc((CMapStringToPtr*)map, rPosition, rKey, (void**)rValue);
    }

    /// <summary>
    /// Copies the list's first word into the iterator, so iteration starts from the node that word
    /// points to.
    /// </summary>
    internal static unsafe std.EventListUncheckedIterator* GetEventListBegin(std.EventList* list, std.EventListUncheckedIterator* result)
    {
        *(int*)result = *(int*)list;
        return result;
    }

    internal static unsafe std.EventListIterator* ConstructEventListIterator(std.EventListIterator* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static unsafe bool EventListIteratorNotEquals(std.EventListIterator* iterator, std.EventListIterator* right)
    {
        return *(int*)iterator != *(int*)right;
    }

    /// <summary>
    /// Each list node holds its next link at offset 0, its prev link at 4 and the stored value from
    /// 8, so the value sits 8 bytes past the node address.
    /// </summary>
    internal static unsafe EventListElement* GetConstEventListElement(std.EventListConstIterator* iterator)
    {
        return (EventListElement*)(*(int*)iterator + 8);
    }

    /// <summary>
    /// An int vector is three words: first element at 0, one past the last element at 4, and end of
    /// storage at 8. All zero means empty with no storage.
    /// </summary>
    internal static unsafe std.IntVector* ConstructIntVector(std.IntVector* vector)
    {
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
        return vector;
    }

    /// <summary>
    /// Storage is released only when the first pointer is set, after cej is called on the vector.
    /// All three words are then zeroed, so a second call finds nothing to free.
    /// </summary>
    internal static unsafe void TidyIntVector(std.IntVector* vector)
    {
        if (*(int*)vector != 0)
        {
            cej((std._Container_base0*)vector);
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    internal static unsafe uint GetIntVectorSize(std.IntVector* vector)
    {
        // Byte distance from first to last divided by 4; with first at 0x1000 and last at 0x100C
        // the size is 3.
        return (uint)(*(int*)((byte*)vector + 4) - *(int*)vector >> 2);
    }

    /// <summary>
    /// Appends one int. When value points into the vector's own storage, its index is taken before
    /// bkd may move that storage. bnu then receives the address rebuilt from the new first word
    /// plus index times 4. bkd runs only when last has reached the end of storage, and last
    /// advances by 4 bytes after either path.
    /// </summary>
    internal static unsafe void PushBackInt(std.IntVector* vector, int* value)
    {
        uint last = (uint)*(int*)((byte*)vector + 4);
        // Unsigned comparison turns this into a test that value lies in the half-open range from
        // first to last.
        bool inside = (uint)value < last && (uint)*(int*)vector <= (uint)value;
        if (inside)
        {
            uint index = (uint)((int)value - *(int*)vector >> 2);
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                bkd(vector, 1u);
            }
            bnu((std.IntAllocator*)((byte*)vector + 12), (int*)*(int*)((byte*)vector + 4), (int*)((int)(index * 4u) + *(int*)vector));
            *(int*)((byte*)vector + 4) = *(int*)((byte*)vector + 4) + 4;
        }
        else
        {
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                bkd(vector, 1u);
            }
            bnv((std.IntAllocator*)((byte*)vector + 12), (int*)*(int*)((byte*)vector + 4), value);
            *(int*)((byte*)vector + 4) = *(int*)((byte*)vector + 4) + 4;
        }
    }

    /// <summary>
    /// Allocates a GCHandle with no target and keeps its numeric value in the handle's first word.
    /// Native memory can then refer to a managed object through it; AssignPinpoint sets the target
    /// afterwards.
    /// </summary>
    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static unsafe PinpointHandle* ConstructPinpointHandle(PinpointHandle* handle)
    {
        IntPtr ptr = (IntPtr)GCHandle.Alloc(null);
        *(int*)handle = (int)ptr.ToPointer();
        return handle;
    }

    /// <summary>
    /// Must run once for each ConstructPinpointHandle. The word is zeroed after Free so it no
    /// longer holds the released handle.
    /// </summary>
    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe void DestructPinpointHandle(PinpointHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
        gcHandle.Free();
        *(int*)handle = 0;
    }

    /// <summary>
    /// Changing Target keeps the same handle, so the stored word stays valid and only the
    /// referenced pinpoint changes.
    /// </summary>
    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe PinpointHandle* AssignPinpoint(PinpointHandle* handle, IPinpoint pinpoint)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
        gcHandle.Target = pinpoint;
        return handle;
    }

    /// <summary>
    /// Returns null until AssignPinpoint has stored a pinpoint, because the handle was allocated
    /// with no target.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe IPinpoint GetPinpoint(PinpointHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
        return (IPinpoint)gcHandle.Target;
    }

    /// <summary>
    /// Same lookup as GetPinpoint.
    /// </summary>
    [SecuritySafeCritical]
    internal static unsafe IPinpoint ToPinpoint(PinpointHandle* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
        return (IPinpoint)gcHandle.Target;
    }

    /// <summary>
    /// This overload only clears the slot; the one taking nullValue also rejects a non-zero
    /// nullValue.
    /// </summary>
    internal static unsafe MobileSystemPtr* ConstructMobileSystemPtr(MobileSystemPtr* ptr)
    {
        *(int*)ptr = 0;
        return ptr;
    }

    internal static unsafe MobileSystemPtr* ConstructMobileSystemPtr(MobileSystemPtr* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    /// <summary>
    /// Raises a COM error on a null slot; MobileSystemPtrIsValid is the non-throwing test.
    /// </summary>
    internal static unsafe mss.IMobileSystem* GetMobileSystem(MobileSystemPtr* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (mss.IMobileSystem*)value;
    }

    internal static unsafe bool MobileSystemPtrIsValid(MobileSystemPtr* ptr)
    {
        return *(int*)ptr != 0;
    }

    /// <summary>
    /// Starts from null, then bkp fills the slot from the variant. Any negative result is raised as
    /// a COM error except one specific code, which is tolerated. In that case the slot keeps
    /// whatever bkp left, so check it with GetInformationElementsRaw or a null test before calling
    /// GetInformationElements.
    /// </summary>
    internal static unsafe InformationElementsPtr* ConstructInformationElementsPtr(InformationElementsPtr* ptr, _variant_t* varSrc)
    {
        *(int*)ptr = 0;
        int hr = bkp(ptr, varSrc);
        if (hr < 0 && hr != -2147467262)
        {
            _com_issue_error(hr);
        }
        return ptr;
    }

    internal static unsafe tcb.IEEInformationElements* GetInformationElementsRaw(InformationElementsPtr* ptr)
    {
        return (tcb.IEEInformationElements*)*(int*)ptr;
    }

    internal static unsafe tcb.IEEInformationElements* GetInformationElements(InformationElementsPtr* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (tcb.IEEInformationElements*)value;
    }

    internal static unsafe bool InformationElementsPtrNotEqualsNull(InformationElementsPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe tcb.IEEInformationElement* GetInformationElement(InformationElementPtr* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (tcb.IEEInformationElement*)value;
    }

    internal static unsafe bool InformationElementPtrNotEqualsNull(InformationElementPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe bool InterfacePtrNotEqualsNull(InterfacePtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    /// <summary>
    /// Byte-count form of AllocateCharBuffer: no element scaling and no overflow step, with the
    /// same 128-byte inline threshold.
    /// </summary>
    internal static unsafe sbyte* AllocateCharBufferBytes(ATL.CharBuffer* buffer, uint nBytes)
    {
        if (nBytes > 128u)
        {
            AllocateCharBufferOnHeap(buffer, nBytes);
        }
        else
        {
            *(int*)buffer = (int)((byte*)buffer + 4);
        }
        return (sbyte*)*(int*)buffer;
    }

    /// <summary>
    /// Only for a pointer that came from malloc in AllocateCharBufferOnHeap; DestructCharBuffer
    /// checks for that before calling here.
    /// </summary>
    internal static unsafe void FreeCharBufferHeap(ATL.CharBuffer* buffer)
    {
        free((void*)*(int*)buffer);
    }

    internal static unsafe char* AllocateWideBufferBytes(ATL.WideBuffer* buffer, uint nBytes)
    {
        if (nBytes > 128u)
        {
            AllocateWideBufferOnHeap(buffer, nBytes);
        }
        else
        {
            *(int*)buffer = (int)((byte*)buffer + 4);
        }
        return (char*)*(int*)buffer;
    }

    internal static unsafe void FreeWideBufferHeap(ATL.WideBuffer* buffer)
    {
        free((void*)*(int*)buffer);
    }

    /// <summary>
    /// The allocator copy and construct helpers here and below have no fields to set and return the
    /// target unchanged.
    /// </summary>
    internal static unsafe std.StringAllocatorBase* CopyStringAllocatorBase(std.StringAllocatorBase* allocator, std.StringAllocatorBase* other)
    {
        return allocator;
    }

    internal static unsafe std.StringVal* ConstructStringVal(std.StringVal* val, std.CharAllocator* allocator)
    {
        return val;
    }

    internal static unsafe void DestructStringVal(std.StringVal* val)
    {
    }

    internal static unsafe std.CharAllocator* CopyCharAllocator(std.CharAllocator* allocator, std.CharAllocator* other)
    {
        return allocator;
    }

    internal static unsafe bool MessageProviderPtrEqualsNull(MessageProviderPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool ProfilePtrEqualsNull(ProfilePtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool StatDataPtrEqualsNull(StatDataPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool CellNameToolPtrEqualsNull(CellNameToolPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool AttributeHandlerPtrEqualsNull(AttributeHandlerPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool MsgPtrEqualsNull(MsgPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool EnumUnknownPtrEqualsNull(EnumUnknownPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    /// <summary>
    /// The list teardown is done by bld; FreeEventListHead separately deletes the block its first
    /// word points to.
    /// </summary>
    internal static unsafe void DestructEventList(std.EventList* list)
    {
        bld(list);
    }

    internal static unsafe void FreeEventListHead(std.jj* list)
    {
        delete((void*)*(int*)list);
    }

    /// <summary>
    /// The next link is the node's first word, so the node address doubles as the address of its
    /// next link.
    /// </summary>
    internal static unsafe std.EventListVal._Node** GetNextNode(std.EventListVal._Node* node)
    {
        return (std.EventListVal._Node**)node;
    }

    internal static unsafe std.NodeAllocator* ConstructNodeAllocator(std.NodeAllocator* allocator)
    {
        return allocator;
    }

    internal static unsafe std.NodeAllocator* ConstructNodeAllocator(std.NodeAllocator* allocator, std.NodeAllocator* other)
    {
        return allocator;
    }

    internal static unsafe bool EventListIteratorEquals(std.EventListIterator* iterator, std.EventListIterator* right)
    {
        return *(int*)iterator == *(int*)right;
    }

    internal static unsafe std.EventListConstIterator* ConstructConstEventListIterator(std.EventListConstIterator* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static unsafe EventListElement* GetEventListElement(std.EventListConstIterator* iterator)
    {
        return (EventListElement*)(*(int*)iterator + 8);
    }

    /// <summary>
    /// Begin and end iterators are copies of the first and last words. The range is half-open, so
    /// they are equal on an empty vector.
    /// </summary>
    internal static unsafe std.IntVectorIterator* GetIntVectorBegin(std.IntVector* vector, std.IntVectorIterator* result)
    {
        *(int*)result = *(int*)vector;
        return result;
    }

    internal static unsafe std.IntVectorIterator* GetIntVectorEnd(std.IntVector* vector, std.IntVectorIterator* result)
    {
        *(int*)result = *(int*)((byte*)vector + 4);
        return result;
    }

    /// <summary>
    /// Same range test PushBackInt uses to detect a value aliasing the vector's own storage.
    /// </summary>
    internal static unsafe bool IsInsideIntVector(std.IntVector* vector, int* ptr)
    {
        return (uint)ptr < (uint)*(int*)((byte*)vector + 4) && (uint)*(int*)vector <= (uint)ptr;
    }

    /// <summary>
    /// Same teardown as TidyIntVector, leaving all three words at zero.
    /// </summary>
    internal static unsafe void DestroyIntVector(std.IntVector* vector)
    {
        if (*(int*)vector != 0)
        {
            cej((std._Container_base0*)vector);
            delete((void*)*(int*)vector);
        }
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
    }

    internal static unsafe void OrphanIntVectorRange(std.IntVector* vector, int* first, int* last)
    {
    }

    /// <summary>
    /// Zeroes the same three words ConstructIntVector does; the allocator argument is not used.
    /// </summary>
    internal static unsafe std.IntVectorVal* ConstructIntVectorVal(std.IntVectorVal* val, std.IntAllocator* allocator)
    {
        *(int*)val = 0;
        *(int*)((byte*)val + 4) = 0;
        *(int*)((byte*)val + 8) = 0;
        return val;
    }

    internal static unsafe void DestructIntVectorVal(std.IntVectorVal* val)
    {
    }

    internal static unsafe std.IntAllocator* ConstructIntAllocator(std.IntAllocator* allocator)
    {
        return allocator;
    }

    internal static unsafe std.IntAllocator* ConstructIntAllocator(std.IntAllocator* allocator, std.IntAllocator* other)
    {
        return allocator;
    }

    internal static unsafe std.EventListUncheckedIterator* ConstructEventListUncheckedIterator(std.EventListUncheckedIterator* iterator, std.EventListVal._Node* node, std.jj* list)
    {
        *(int*)iterator = (int)node;
        return iterator;
    }

    internal static unsafe bool InformationElementsPtrEqualsNull(InformationElementsPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool InformationElementPtrEqualsNull(InformationElementPtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool InterfacePtrEqualsNull(InterfacePtr* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    /// <summary>
    /// malloc of exactly nBytes. A null result is sent to AtlThrow before anything is stored, so a
    /// failed call never writes null into the buffer word through this path.
    /// </summary>
    internal static unsafe void AllocateCharBufferOnHeap(ATL.CharBuffer* buffer, uint nBytes)
    {
        sbyte* memory = (sbyte*)malloc(nBytes);
        if (memory == null)
        {
            AtlThrow(-2147024882);
        }
        *(int*)buffer = (int)memory;
    }

    internal static unsafe void AllocateWideBufferOnHeap(ATL.WideBuffer* buffer, uint nBytes)
    {
        char* memory = (char*)malloc(nBytes);
        if (memory == null)
        {
            AtlThrow(-2147024882);
        }
        *(int*)buffer = (int)memory;
    }

    /// <summary>
    /// Stores the new size, then writes a terminating zero right after the last character. It
    /// writes into whichever storage the capacity word selects: the heap block for 8 or more, the
    /// inline bytes otherwise. For newSize 3 the zero goes at byte 6. newSize must not exceed the
    /// capacity.
    /// </summary>
    internal static unsafe void SetWStringEnd(std.WString* str, uint newSize)
    {
        *(int*)((byte*)str + 16) = (int)newSize;
        char* chars;
        if (8u <= (uint)*(int*)((byte*)str + 20))
        {
            chars = (char*)*(int*)str;
        }
        else
        {
            chars = (char*)str;
        }
        *(short*)((byte*)chars + newSize * 2u) = 0;
    }

    internal static unsafe void DeallocateChars(std.CharAllocator* allocator, char* ptr, uint count)
    {
        delete((void*)ptr);
    }

    /// <summary>
    /// The prev link sits at offset 4, right after the next link.
    /// </summary>
    internal static unsafe std.EventListVal._Node** GetPrevNode(std.EventListVal._Node* node)
    {
        return (std.EventListVal._Node**)((byte*)node + 4);
    }

    internal static unsafe EventListElement* GetNodeValue(std.EventListVal._Node* node)
    {
        return (EventListElement*)((byte*)node + 8);
    }

    internal static unsafe std.EventListVal* ConstructEventListVal(std.EventListVal* val, std.NodeAllocator* allocator)
    {
        return val;
    }

    internal static unsafe void DeallocateNode(std.jo* allocator, std.EventListVal._Node* ptr, uint count)
    {
        delete((void*)ptr);
    }

    internal static unsafe std.EventListVal._Node* AllocateNodes(std.jo* allocator, uint count)
    {
        return bob(count, 0);
    }

    internal static unsafe std.EventListIterator* ConstructEventListIterator(std.EventListIterator* iterator, std.EventListVal._Node* node, std.jj* list)
    {
        *(int*)iterator = (int)node;
        return iterator;
    }

    /// <summary>
    /// Same byte arithmetic as GetIntVectorSize but measured to the end of storage.
    /// </summary>
    internal static unsafe uint GetIntVectorCapacity(std.IntVector* vector)
    {
        return (uint)(*(int*)((byte*)vector + 8) - *(int*)vector >> 2);
    }

    /// <summary>
    /// 1073741823 is the largest count whose byte size, count times 4, still fits in 32 bits.
    /// </summary>
    internal static unsafe uint GetIntVectorMaxSize(std.IntVector* vector)
    {
        return 1073741823u;
    }

    internal static unsafe void DestroyIntRange(std.IntVector* vector, int* first, int* last)
    {
    }

    /// <summary>
    /// Grows capacity by half and then takes the larger of that and count. Capacity 10 gives 15, so
    /// count 12 yields 15 and count 20 yields 20. If adding half would pass 1073741823, the grown
    /// value is 0 and count alone decides. Capacity 0 also gives 0.
    /// </summary>
    internal static unsafe uint GetIntVectorGrowTo(std.IntVector* vector, uint count)
    {
        uint grown;
        uint capacity = (uint)(*(int*)((byte*)vector + 8) - *(int*)vector >> 2);
        uint half = capacity >> 1;
        if (1073741823u - half < capacity)
        {
            grown = 0u;
        }
        else
        {
            grown = half + capacity;
        }
        uint result = grown;
        if (grown < count)
        {
            result = count;
        }
        return result;
    }

    internal static unsafe void DeallocateInts(std.IntAllocator* allocator, int* ptr, uint count)
    {
        delete((void*)ptr);
    }

    internal static unsafe std.IntVectorIterator* ConstructIntVectorIterator(std.IntVectorIterator* iterator, int* ptr, std._Container_base0* vector)
    {
        *(int*)iterator = (int)ptr;
        return iterator;
    }

    internal static unsafe bool IntVectorConstIteratorNotEquals(std.IntVectorConstIterator* iterator, std.IntVectorConstIterator* right)
    {
        return *(int*)iterator != *(int*)right;
    }

    internal static unsafe uint GetWStringMaxSize(std.WString* str)
    {
        // One below the value GetCharAllocatorMaxSize returns.
        return 2147483646u;
    }

    internal static unsafe std.EventListConstIterator* ConstructConstEventListIterator(std.EventListConstIterator* iterator, std.EventListVal._Node* node, std.jj* list)
    {
        *(int*)iterator = (int)node;
        return iterator;
    }

    internal static unsafe int* AllocateInts(std.IntAllocator* allocator, uint count)
    {
        return boe(count, 0);
    }

    internal static unsafe uint GetIntAllocatorMaxSize(std.IntAllocator* allocator)
    {
        return 1073741823u;
    }

    internal static unsafe std.IntVectorConstIterator* ConstructIntVectorConstIterator(std.IntVectorConstIterator* iterator, int* ptr, std._Container_base0* vector)
    {
        *(int*)iterator = (int)ptr;
        return iterator;
    }

    internal static unsafe bool IntVectorConstIteratorEquals(std.IntVectorConstIterator* iterator, std.IntVectorConstIterator* right)
    {
        return *(int*)iterator == *(int*)right;
    }

    internal static unsafe char* AllocateChars(std.CharAllocator* allocator, uint count)
    {
        return bof(count, 0);
    }

    internal static unsafe uint GetCharAllocatorMaxSize(std.CharAllocator* allocator)
    {
        return 2147483647u;
    }

    internal static unsafe void CheckIntVectorConstIteratorCompat(std.IntVectorConstIterator* iterator, std.IntVectorConstIterator* other)
    {
    }

    /// <summary>
    /// Count is the word at offset 8, so an empty array gives -1.
    /// </summary>
    internal static unsafe int GetInfoElementArrayUpperBound(InfoElementArray* array)
    {
        return *(int*)((byte*)array + 8) - 1;
    }

    internal static unsafe void RemoveAllInfoElements(InfoElementArray* array)
    {
        bou(array, 0, -1);
    }

    /// <summary>
    /// Checks the index against the count at offset 8. It then returns the slot address at the data
    /// pointer, stored at offset 4, plus 4 bytes per index. Out of range calls
    /// AfxThrowInvalidArgException; the null return is reached only if that call returns.
    /// </summary>
    internal static unsafe DataProvider.SystemList.System.Ie** GetInfoElementAt(InfoElementArray* array, int nIndex)
    {
        if (nIndex >= 0 && nIndex < *(int*)((byte*)array + 8))
        {
            return (DataProvider.SystemList.System.Ie**)(nIndex * 4 + *(int*)((byte*)array + 4));
        }
        AfxThrowInvalidArgException();
        return null;
    }

    /// <summary>
    /// When bit 0 of the archive word at offset 24 is clear, the current count goes to cfc. When it
    /// is set, cfb supplies a count that is passed to bou with the array. bov then receives the
    /// data pointer and the count as they stand after that step, so on the set branch it sees the
    /// new values.
    /// </summary>
    internal static unsafe void SerializeInfoElements(InfoElementArray* array, CArchive* archive)
    {
        if ((*(int*)((byte*)archive + 24) & 1) == 0)
        {
            cfc(archive, (uint)*(int*)((byte*)array + 8));
        }
        else
        {
            uint count = cfb(archive);
            bou(array, (int)count, -1);
        }
        bov(archive, (DataProvider.SystemList.System.Ie**)*(int*)((byte*)array + 4), *(int*)((byte*)array + 8));
    }

    internal static unsafe int GetStringArraySize(StringArray* array)
    {
        return *(int*)((byte*)array + 8);
    }

    internal static unsafe void RemoveAllStrings(StringArray* array)
    {
        bow(array, 0, -1);
    }

    /// <summary>
    /// The new element goes at the index equal to the current count, and that index is returned, so
    /// the first add on an empty array returns 0.
    /// </summary>
    internal static unsafe int AddString(StringArray* array, ATL.CString* newElement)
    {
        int index = *(int*)((byte*)array + 8);
        boy(array, index, newElement);
        return index;
    }
}
