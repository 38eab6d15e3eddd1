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
    internal static unsafe bool GetIntFromVariant(DataProvider* provider, tagVARIANT* variant, int* result)
    {
        bool converted = false;
        *result = 0;
        byte* data = (byte*)variant + 8;
        // Field 0 of the VARIANT is the type tag and the payload starts at offset 8. The result is
        // 0 whenever false is returned.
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
                // A double outside the int range is rejected, not wrapped. NaN fails both
                // comparisons, so it is rejected too.
                if (*(double*)data >= -2147483648.0 && *(double*)data <= 2147483647.0)
                {
                    *result = (int)(*(double*)data);
                    converted = true;
                }
                break;
            case 17: // VT_UI1
                *result = *data;
                converted = true;
                break;
        }
        return converted;
    }

    internal static unsafe void* DeleteEvent(DataProvider.Event* evt, uint flags)
    {
        DestructEvent(evt);
        // Bit 0 of flags decides whether the memory is freed as well as destructed. Without it the
        // object is only torn down in place, as for an array element or a stack object.
        if ((flags & 1u) != 0u)
        {
            delete((void*)evt);
        }
        // The same pointer is returned even after it is freed, so a caller must not dereference it
        // when bit 0 was set.
        return (void*)evt;
    }

    internal static unsafe void* DeleteSystem(DataProvider.SystemList.System* system, uint flags)
    {
        bej(system);
        if ((flags & 1u) != 0u)
        {
            delete((void*)system);
        }
        return (void*)system;
    }

    internal static unsafe void* DeleteInfoElement(DataProvider.SystemList.System.Ie* element, uint flags)
    {
        if ((flags & 1u) != 0u)
        {
            delete((void*)element);
        }
        return (void*)element;
    }

    internal static unsafe void RemoveAllServerNames(DataProvider.SystemList.System* system)
    {
        bow((ju*)((byte*)system + 20), 0, -1);
    }

    internal static unsafe int GetServerCount(DataProvider.SystemList.System* system)
    {
        return *(int*)((byte*)system + 28);
    }

    internal static unsafe void GetServerName(DataProvider.SystemList.System* system, int pos, ATL.bn* strServerName)
    {
        // An index outside 0 to count-1 leaves strServerName untouched and raises no error, so
        // callers cannot tell a miss from a hit.
        if (pos >= 0 && pos < *(int*)((byte*)system + 28))
        {
            if (pos < *(int*)((byte*)system + 28))
            {
                // The server names are stored as 4-byte entries starting at the address held at
                // offset 24. Entry 3, for example, is 12 bytes past that base.
                cer(strServerName, (ATL.bn*)(pos * 4 + *(int*)((byte*)system + 24)));
            }
            else
            {
                AfxThrowInvalidArgException();
            }
        }
    }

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

    internal static unsafe void DestructEvent(DataProvider.Event* evt)
    {
        ceq((ATL.bn*)evt);
    }

    internal static unsafe bool HasAllInterfaces(DataProvider* provider)
    {
        byte* p = (byte*)provider;
        // All five interface slots must be non-null. If any one of them failed to load, the
        // provider counts as unusable.
        return *(int*)(p + 152) != 0
            && *(int*)(p + 84) != 0
            && *(int*)(p + 76) != 0
            && *(int*)(p + 72) != 0
            && *(int*)(p + 88) != 0;
    }

    internal static unsafe void DestructCharBuffer(ATL.fm* buffer)
    {
        // The buffer starts with a pointer that either points at its own inline storage (offset 4)
        // or at heap memory. Only the heap case is freed, so the inline case must never reach
        // free.
        if (*(int*)buffer != (int)((byte*)buffer + 4))
        {
            FreeCharBufferHeap(buffer);
        }
    }

    internal static unsafe sbyte* GetCharBuffer(ATL.fm* buffer)
    {
        return (sbyte*)*(int*)buffer;
    }

    internal static unsafe sbyte* AllocateCharBuffer(ATL.fm* buffer, uint nElements)
    {
        uint size = 0u;
        ulong bytes = nElements;
        // nElements is 32-bit here, so this check only matters in the wide version, where the
        // element count is doubled.
        if (bytes <= 4294967295ul)
        {
            size = (uint)bytes;
        }
        else
        {
            atc(-2147024362);
        }
        // Requests of 128 bytes or fewer use the inline storage. Larger ones go to malloc and must
        // later be released through DestructCharBuffer.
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

    internal static unsafe void DestructWideBuffer(ATL.fn* buffer)
    {
        if (*(int*)buffer != (int)((byte*)buffer + 4))
        {
            FreeWideBufferHeap(buffer);
        }
    }

    internal static unsafe char* GetWideBuffer(ATL.fn* buffer)
    {
        return (char*)*(int*)buffer;
    }

    internal static unsafe char* AllocateWideBuffer(ATL.fn* buffer, uint nElements)
    {
        uint size = 0u;
        // The size is counted in bytes, two per wide char. 64 chars is 128 bytes and fits inline,
        // while 65 chars is 130 bytes and goes to the heap.
        ulong bytes = nElements * 2ul;
        // A count of 0x80000000 or more doubles past 32 bits and is reported as an error instead
        // of being silently truncated.
        if (bytes <= 4294967295ul)
        {
            size = (uint)bytes;
        }
        else
        {
            atc(-2147024362);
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

    internal static unsafe bool StringNotEquals(ATL.bn* str1, sbyte* psz2)
    {
        return cew(str1, psz2) != 0;
    }

    internal static unsafe std.fc* CopyConstructWString(std.fc* str, std.fc* right)
    {
        *(int*)((byte*)str + 20) = 7;
        *(int*)((byte*)str + 16) = 0;
        *(short*)str = 0;
        // The whole of right is copied, from position 0 with an unlimited count.
        biu(str, right, 0u, uint.MaxValue);
        return str;
    }

    internal static unsafe void TidyWString(std.fc* str)
    {
        // A capacity of 8 or more means the first field holds a heap pointer that must be deleted.
        // Below that, the characters are inline and nothing is freed.
        if (8u <= (uint)*(int*)((byte*)str + 20))
        {
            delete((void*)*(int*)str);
        }
        *(int*)((byte*)str + 20) = 7;
        *(int*)((byte*)str + 16) = 0;
        *(short*)str = 0;
    }

    internal static unsafe uint GetWStringLength(std.fc* str)
    {
        // The length is in wide chars and excludes the terminator.
        return (uint)*(int*)((byte*)str + 16);
    }

    internal static unsafe fd* ConstructFdPtr(fd* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        // Only a literal null may be passed to construct this smart pointer. The slot is zeroed
        // first, so the object is still in a defined empty state if the error is raised.
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe hy* ConstructMessageProviderPtr(hy* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe mp.IEEMessageProvider* GetMessageProvider(hy* ptr)
    {
        uint value = (uint)*(int*)ptr;
        // A null interface is turned into a COM error instead of being dereferenced by the caller.
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (mp.IEEMessageProvider*)value;
    }

    internal static unsafe bool MessageProviderPtrNotEqualsNull(hy* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe hz* ConstructProfilePtr(hz* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe tc.IEEProfile* GetProfile(hz* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (tc.IEEProfile*)value;
    }

    internal static unsafe bool ProfilePtrNotEqualsNull(hz* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    /// <summary>
    /// This constructor accepts no null argument, so it never raises an error.
    /// </summary>
    internal static unsafe ia* ConstructStatDataPtr(ia* ptr)
    {
        *(int*)ptr = 0;
        return ptr;
    }

    internal static unsafe sd.IEEStatData* GetStatData(ia* ptr)
    {
        // Unlike the other accessors, this returns null without raising an error.
        return (sd.IEEStatData*)*(int*)ptr;
    }

    internal static unsafe bool StatDataPtrNotEqualsNull(ia* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe ib* ConstructCellNameToolPtr(ib* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe cnt.IEECellNameTool* GetCellNameTool(ib* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (cnt.IEECellNameTool*)value;
    }

    internal static unsafe bool CellNameToolPtrNotEqualsNull(ib* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe ic* ConstructAttributeHandlerPtr(ic* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe atrh.IEEAttributeHandler* GetAttributeHandler(ic* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (atrh.IEEAttributeHandler*)value;
    }

    internal static unsafe bool AttributeHandlerPtrNotEqualsNull(ic* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe ig* ConstructMsgPtr(ig* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe bool MsgPtrNotEqualsNull(ig* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe IMsg** GetMsgAddress(ig* ptr)
    {
        // The address of the slot is handed out so that a COM call can write a new interface into
        // it. Any pointer already stored there is overwritten, not released here.
        return (IMsg**)ptr;
    }

    internal static unsafe fg* ConstructEnumUnknownPtr(fg* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe IEnumUnknown* GetEnumUnknownRaw(fg* ptr)
    {
        // The raw accessor returns null without raising an error. Use GetEnumUnknown when null
        // must be treated as failure.
        return (IEnumUnknown*)*(int*)ptr;
    }

    internal static unsafe IEnumUnknown* GetEnumUnknown(fg* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (IEnumUnknown*)value;
    }

    internal static unsafe bool EnumUnknownPtrIsValid(fg* ptr)
    {
        return *(int*)ptr != 0;
    }

    internal static unsafe bool EnumUnknownPtrNotEqualsNull(fg* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe int LookupEvent(ff* map, sbyte* key, DataProvider.Event** rValue)
    {
        // This follows CMapStringToPtr::Lookup and returns nonzero only when the key is present,
        // in which case rValue is filled in.
        return cfy((CMapStringToPtr*)map, key, (void**)rValue);
    }

    internal static unsafe void GetNextEvent(ff* map, __POSITION** rPosition, ATL.bn* rKey, DataProvider.Event** rValue)
    {
        cgb((CMapStringToPtr*)map, rPosition, rKey, (void**)rValue);
    }

    internal static unsafe std.ii* GetEventListBegin(std.ih* list, std.ii* result)
    {
        *(int*)result = *(int*)list;
        return result;
    }

    internal static unsafe std.ij* ConstructEventListIterator(std.ij* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static unsafe bool EventListIteratorNotEquals(std.ij* iterator, std.ij* right)
    {
        return *(int*)iterator != *(int*)right;
    }

    internal static unsafe EventListElement* GetConstEventListElement(std.ik* iterator)
    {
        // A list node holds the next pointer at 0 and the previous pointer at 4, and the element
        // value starts at offset 8.
        return (EventListElement*)(*(int*)iterator + 8);
    }

    internal static unsafe std.il* ConstructIntVector(std.il* vector)
    {
        *(int*)vector = 0;
        *(int*)((byte*)vector + 4) = 0;
        *(int*)((byte*)vector + 8) = 0;
        return vector;
    }

    internal static unsafe void TidyIntVector(std.il* vector)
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

    internal static unsafe uint GetIntVectorSize(std.il* vector)
    {
        // The vector stores the first, last and end pointers at 0, 4 and 8. Its size is the byte
        // distance divided by 4, so 40 bytes gives 10 ints.
        return (uint)(*(int*)((byte*)vector + 4) - *(int*)vector >> 2);
    }

    internal static unsafe void PushBackInt(std.il* vector, int* value)
    {
        uint last = (uint)*(int*)((byte*)vector + 4);
        // The code checks whether value points into this vector's own storage. If so, growing
        // could reallocate and leave value dangling.
        bool inside = (uint)value < last && (uint)*(int*)vector <= (uint)value;
        if (inside)
        {
            // The element's index is saved before any growth, so the source can be found again at
            // its new address after reallocation.
            uint index = (uint)((int)value - *(int*)vector >> 2);
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                bkd(vector, 1u);
            }
            // The source is re-read from the possibly moved buffer using the saved index, not from
            // the old value pointer.
            bnu((std.iz*)((byte*)vector + 12), (int*)*(int*)((byte*)vector + 4), (int*)((int)(index * 4u) + *(int*)vector));
            *(int*)((byte*)vector + 4) = *(int*)((byte*)vector + 4) + 4;
        }
        else
        {
            if ((int)last == *(int*)((byte*)vector + 8))
            {
                bkd(vector, 1u);
            }
            bnv((std.iz*)((byte*)vector + 12), (int*)*(int*)((byte*)vector + 4), value);
            *(int*)((byte*)vector + 4) = *(int*)((byte*)vector + 4) + 4;
        }
    }

    [SecuritySafeCritical]
    [DebuggerStepThrough]
    internal static unsafe im* ConstructPinpointHandle(im* handle)
    {
        // The handle is created with a null target so the native object can hold a managed
        // reference. The target is filled in later by AssignPinpoint.
        IntPtr ptr = (IntPtr)GCHandle.Alloc(null);
        *(int*)handle = (int)ptr.ToPointer();
        return handle;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe void DestructPinpointHandle(im* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
        // Each handle must be freed exactly once. Zeroing the slot afterwards marks it as
        // released.
        gcHandle.Free();
        *(int*)handle = 0;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe im* AssignPinpoint(im* handle, IPinpoint pinpoint)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
        // Replacing the target keeps the same handle, so nothing needs to be freed here.
        gcHandle.Target = pinpoint;
        return handle;
    }

    [SecuritySafeCritical]
    internal static unsafe IPinpoint GetPinpoint(im* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
        return (IPinpoint)gcHandle.Target;
    }

    [SecuritySafeCritical]
    internal static unsafe IPinpoint ToPinpoint(im* handle)
    {
        GCHandle gcHandle = (GCHandle)new IntPtr(*(int*)handle);
        // This behaves the same as GetPinpoint and returns null if no pinpoint has been assigned.
        return (IPinpoint)gcHandle.Target;
    }

    internal static unsafe fh* ConstructMobileSystemPtr(fh* ptr)
    {
        *(int*)ptr = 0;
        return ptr;
    }

    internal static unsafe fh* ConstructMobileSystemPtr(fh* ptr, int nullValue)
    {
        *(int*)ptr = 0;
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return ptr;
    }

    internal static unsafe mss.IMobileSystem* GetMobileSystem(fh* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (mss.IMobileSystem*)value;
    }

    internal static unsafe bool MobileSystemPtrIsValid(fh* ptr)
    {
        return *(int*)ptr != 0;
    }

    internal static unsafe io* ConstructInformationElementsPtr(io* ptr, _variant_t* varSrc)
    {
        *(int*)ptr = 0;
        int hr = bkp(ptr, varSrc);
        // One specific failure result from bkp is tolerated. Every other negative result raises a
        // COM error, and success returns normally.
        if (hr < 0 && hr != -2147467262)
        {
            _com_issue_error(hr);
        }
        return ptr;
    }

    internal static unsafe tcb.IEEInformationElements* GetInformationElementsRaw(io* ptr)
    {
        // This returns null without raising an error.
        return (tcb.IEEInformationElements*)*(int*)ptr;
    }

    internal static unsafe tcb.IEEInformationElements* GetInformationElements(io* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (tcb.IEEInformationElements*)value;
    }

    internal static unsafe bool InformationElementsPtrNotEqualsNull(io* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe tcb.IEEInformationElement* GetInformationElement(ip* ptr)
    {
        uint value = (uint)*(int*)ptr;
        if (value == 0u)
        {
            _com_issue_error(-2147467261);
        }
        return (tcb.IEEInformationElement*)value;
    }

    internal static unsafe bool InformationElementPtrNotEqualsNull(ip* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe bool InterfacePtrNotEqualsNull(iq* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr != 0;
    }

    internal static unsafe sbyte* AllocateCharBufferBytes(ATL.fm* buffer, uint nBytes)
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

    internal static unsafe void FreeCharBufferHeap(ATL.fm* buffer)
    {
        free((void*)*(int*)buffer);
    }

    internal static unsafe char* AllocateWideBufferBytes(ATL.fn* buffer, uint nBytes)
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

    internal static unsafe void FreeWideBufferHeap(ATL.fn* buffer)
    {
        free((void*)*(int*)buffer);
    }

    internal static unsafe std.ir* CopyStringAllocatorBase(std.ir* allocator, std.ir* other)
    {
        return allocator;
    }

    internal static unsafe std.ji* ConstructStringVal(std.ji* val, std.iu* allocator)
    {
        return val;
    }

    internal static unsafe void DestructStringVal(std.ji* val)
    {
    }

    internal static unsafe std.iu* CopyCharAllocator(std.iu* allocator, std.iu* other)
    {
        return allocator;
    }

    internal static unsafe bool MessageProviderPtrEqualsNull(hy* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool ProfilePtrEqualsNull(hz* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool StatDataPtrEqualsNull(ia* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool CellNameToolPtrEqualsNull(ib* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool AttributeHandlerPtrEqualsNull(ic* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool MsgPtrEqualsNull(ig* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool EnumUnknownPtrEqualsNull(fg* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe void DestructEventList(std.ih* list)
    {
        bld(list);
    }

    internal static unsafe void FreeEventListHead(std.jj* list)
    {
        delete((void*)*(int*)list);
    }

    internal static unsafe std.jk._Node** GetNextNode(std.jk._Node* node)
    {
        return (std.jk._Node**)node;
    }

    internal static unsafe std.iw* ConstructNodeAllocator(std.iw* allocator)
    {
        return allocator;
    }

    internal static unsafe std.iw* ConstructNodeAllocator(std.iw* allocator, std.iw* other)
    {
        return allocator;
    }

    internal static unsafe bool EventListIteratorEquals(std.ij* iterator, std.ij* right)
    {
        return *(int*)iterator == *(int*)right;
    }

    internal static unsafe std.ik* ConstructConstEventListIterator(std.ik* iterator)
    {
        *(int*)iterator = 0;
        return iterator;
    }

    internal static unsafe EventListElement* GetEventListElement(std.ik* iterator)
    {
        return (EventListElement*)(*(int*)iterator + 8);
    }

    internal static unsafe std.jl* GetIntVectorBegin(std.il* vector, std.jl* result)
    {
        *(int*)result = *(int*)vector;
        return result;
    }

    internal static unsafe std.jl* GetIntVectorEnd(std.il* vector, std.jl* result)
    {
        *(int*)result = *(int*)((byte*)vector + 4);
        return result;
    }

    internal static unsafe bool IsInsideIntVector(std.il* vector, int* ptr)
    {
        return (uint)ptr < (uint)*(int*)((byte*)vector + 4) && (uint)*(int*)vector <= (uint)ptr;
    }

    internal static unsafe void DestroyIntVector(std.il* vector)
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

    internal static unsafe void OrphanIntVectorRange(std.il* vector, int* first, int* last)
    {
    }

    internal static unsafe std.jm* ConstructIntVectorVal(std.jm* val, std.iz* allocator)
    {
        *(int*)val = 0;
        *(int*)((byte*)val + 4) = 0;
        *(int*)((byte*)val + 8) = 0;
        return val;
    }

    internal static unsafe void DestructIntVectorVal(std.jm* val)
    {
    }

    internal static unsafe std.iz* ConstructIntAllocator(std.iz* allocator)
    {
        return allocator;
    }

    internal static unsafe std.iz* ConstructIntAllocator(std.iz* allocator, std.iz* other)
    {
        return allocator;
    }

    internal static unsafe std.ii* ConstructEventListUncheckedIterator(std.ii* iterator, std.jk._Node* node, std.jj* list)
    {
        *(int*)iterator = (int)node;
        return iterator;
    }

    internal static unsafe bool InformationElementsPtrEqualsNull(io* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool InformationElementPtrEqualsNull(ip* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe bool InterfacePtrEqualsNull(iq* ptr, int nullValue)
    {
        if (nullValue != 0)
        {
            _com_issue_error(-2147467261);
        }
        return *(int*)ptr == 0;
    }

    internal static unsafe void AllocateCharBufferOnHeap(ATL.fm* buffer, uint nBytes)
    {
        // A failed malloc raises an error, so the buffer pointer is never left null.
        sbyte* memory = (sbyte*)malloc(nBytes);
        if (memory == null)
        {
            atc(-2147024882);
        }
        *(int*)buffer = (int)memory;
    }

    internal static unsafe void AllocateWideBufferOnHeap(ATL.fn* buffer, uint nBytes)
    {
        char* memory = (char*)malloc(nBytes);
        if (memory == null)
        {
            atc(-2147024882);
        }
        *(int*)buffer = (int)memory;
    }

    internal static unsafe void SetWStringEnd(std.fc* str, uint newSize)
    {
        *(int*)((byte*)str + 16) = (int)newSize;
        char* chars;
        // This mirrors the small-string rule: at capacity 8 or more the characters live on the
        // heap, otherwise they live inline.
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

    internal static unsafe void DeallocateChars(std.iu* allocator, char* ptr, uint count)
    {
        delete((void*)ptr);
    }

    internal static unsafe std.jk._Node** GetPrevNode(std.jk._Node* node)
    {
        // The previous pointer sits at offset 4, after the next pointer at 0.
        return (std.jk._Node**)((byte*)node + 4);
    }

    internal static unsafe EventListElement* GetNodeValue(std.jk._Node* node)
    {
        return (EventListElement*)((byte*)node + 8);
    }

    internal static unsafe std.jk* ConstructEventListVal(std.jk* val, std.iw* allocator)
    {
        return val;
    }

    internal static unsafe void DeallocateNode(std.jo* allocator, std.jk._Node* ptr, uint count)
    {
        delete((void*)ptr);
    }

    internal static unsafe std.jk._Node* AllocateNodes(std.jo* allocator, uint count)
    {
        return bob(count, 0);
    }

    internal static unsafe std.ij* ConstructEventListIterator(std.ij* iterator, std.jk._Node* node, std.jj* list)
    {
        *(int*)iterator = (int)node;
        return iterator;
    }

    internal static unsafe uint GetIntVectorCapacity(std.il* vector)
    {
        // Capacity is the distance from first to end divided by 4.
        return (uint)(*(int*)((byte*)vector + 8) - *(int*)vector >> 2);
    }

    internal static unsafe uint GetIntVectorMaxSize(std.il* vector)
    {
        // This limit is the largest int count whose byte size still fits in 32 bits.
        return 1073741823u;
    }

    internal static unsafe void DestroyIntRange(std.il* vector, int* first, int* last)
    {
    }

    internal static unsafe uint GetIntVectorGrowTo(std.il* vector, uint count)
    {
        uint grown;
        uint capacity = (uint)(*(int*)((byte*)vector + 8) - *(int*)vector >> 2);
        // Growth is by half again, so a capacity of 10 grows to 15, and 0 stays 0.
        uint half = capacity >> 1;
        // If adding the half would exceed the maximum size, growth falls back to 0. The requested
        // count then decides the new capacity.
        if (1073741823u - half < capacity)
        {
            grown = 0u;
        }
        else
        {
            grown = half + capacity;
        }
        uint result = grown;
        // The result is never smaller than the requested count. For example, capacity 2 grows to
        // 3, but a request for 8 gives 8.
        if (grown < count)
        {
            result = count;
        }
        return result;
    }

    internal static unsafe void DeallocateInts(std.iz* allocator, int* ptr, uint count)
    {
        delete((void*)ptr);
    }

    internal static unsafe std.jl* ConstructIntVectorIterator(std.jl* iterator, int* ptr, std._Container_base0* vector)
    {
        *(int*)iterator = (int)ptr;
        return iterator;
    }

    internal static unsafe bool IntVectorConstIteratorNotEquals(std.br* iterator, std.br* right)
    {
        return *(int*)iterator != *(int*)right;
    }

    internal static unsafe uint GetWStringMaxSize(std.fc* str)
    {
        // The string size limit leaves room for the terminator.
        return 2147483646u;
    }

    internal static unsafe std.ik* ConstructConstEventListIterator(std.ik* iterator, std.jk._Node* node, std.jj* list)
    {
        *(int*)iterator = (int)node;
        return iterator;
    }

    internal static unsafe int* AllocateInts(std.iz* allocator, uint count)
    {
        return boe(count, 0);
    }

    internal static unsafe uint GetIntAllocatorMaxSize(std.iz* allocator)
    {
        return 1073741823u;
    }

    internal static unsafe std.br* ConstructIntVectorConstIterator(std.br* iterator, int* ptr, std._Container_base0* vector)
    {
        *(int*)iterator = (int)ptr;
        return iterator;
    }

    internal static unsafe bool IntVectorConstIteratorEquals(std.br* iterator, std.br* right)
    {
        return *(int*)iterator == *(int*)right;
    }

    internal static unsafe char* AllocateChars(std.iu* allocator, uint count)
    {
        return bof(count, 0);
    }

    internal static unsafe uint GetCharAllocatorMaxSize(std.iu* allocator)
    {
        return 2147483647u;
    }

    internal static unsafe void CheckIntVectorConstIteratorCompat(std.br* iterator, std.br* other)
    {
    }

    internal static unsafe int GetInfoElementArrayUpperBound(jt* array)
    {
        // The upper bound is size minus 1, so an empty array gives -1.
        return *(int*)((byte*)array + 8) - 1;
    }

    internal static unsafe void RemoveAllInfoElements(jt* array)
    {
        bou(array, 0, -1);
    }

    internal static unsafe DataProvider.SystemList.System.Ie** GetInfoElementAt(jt* array, int nIndex)
    {
        // An index outside 0 to size-1 throws instead of returning a pointer. Elements are 4-byte
        // pointers starting at the address held at offset 4.
        if (nIndex >= 0 && nIndex < *(int*)((byte*)array + 8))
        {
            return (DataProvider.SystemList.System.Ie**)(nIndex * 4 + *(int*)((byte*)array + 4));
        }
        AfxThrowInvalidArgException();
        return null;
    }

    internal static unsafe void SerializeInfoElements(jt* array, CArchive* archive)
    {
        // Bit 0 of the archive flags marks loading. When it is clear, the array is being stored
        // and its count is written first.
        if ((*(int*)((byte*)archive + 24) & 1) == 0)
        {
            cfc(archive, (uint)*(int*)((byte*)array + 8));
        }
        else
        {
            uint count = cfb(archive);
            // When loading, the array is resized to the stored count before the elements are read
            // into it.
            bou(array, (int)count, -1);
        }
        // The same call handles both directions, using the array's size after any resize.
        bov(archive, (DataProvider.SystemList.System.Ie**)*(int*)((byte*)array + 4), *(int*)((byte*)array + 8));
    }

    internal static unsafe int GetStringArraySize(ju* array)
    {
        return *(int*)((byte*)array + 8);
    }

    internal static unsafe void RemoveAllStrings(ju* array)
    {
        bow(array, 0, -1);
    }

    internal static unsafe int AddString(ju* array, ATL.bn* newElement)
    {
        // The new string is appended at the current end, so its index equals the old size. Adding
        // to an empty array returns 0.
        int index = *(int*)((byte*)array + 8);
        boy(array, index, newElement);
        return index;
    }
}
