/*
 * Declares the managed entry points into one native card-reader library. Every extern binds to the
 * same DLL name and returns the native status or handle unchanged, with no checking or conversion
 * in between. Device calls take an IntPtr first argument, which is the type returned by hc_init,
 * hc_init_usb and hc_net_init and accepted by hc_exit; the ICC_Reader_* group uses an int instead.
 * Callers own every byte[] buffer: the arrays are pinned and passed as raw pointers with no length
 * attached, so each must be allocated large enough before the call. GetErrMsg is the only member
 * with managed logic, and it turns a status code into text.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
namespace ReaderService
{
/// <summary>
/// Holds no state, since every member is static; an instance of this class would carry nothing.
/// </summary>
public class Reader
{
/// <summary>
/// A bare file name with no directory, so the runtime resolves it through the normal native library
/// search when the first extern here is called. A missing DLL therefore shows up as
/// DllNotFoundException on that first call, and a missing export shows up as
/// EntryPointNotFoundException on the call that needs it, not at startup.
/// </summary>
private const string dllPath = "hc_icrf32.dll";
/// <summary>
/// set_mode and get_mode take no device handle, so the mode they write and read is not tied to any
/// handle passed from this class.
/// </summary>
[DllImport (dllPath)]
public static extern short set_mode(int mode);
[DllImport(dllPath)]
public static extern short get_mode(out int mode);
/// <summary>
/// The port is a signed 16-bit value and the baud an unsigned 32-bit one. The IntPtr comes back
/// exactly as the native side produced it, with no managed check, and it is the pointer the other
/// device calls take first.
/// </summary>
[DllImport (dllPath)]
public static extern IntPtr hc_init(short port,uint baud);
[DllImport (dllPath)]
public static extern short hc_exit(IntPtr icdev);
/// <summary>
/// len tells the native side how many bytes it may write into data_buffer. The marshaller passes
/// only a pointer, so the array must hold at least that many bytes; the same rule applies to every
/// length-plus-buffer pair below.
/// </summary>
[DllImport (dllPath)]
public static extern short srd_ver(IntPtr icdev, short len, byte[] data_buffer);
/// <summary>
/// The USB counterpart of hc_init, selected by an int number. set_usb_number and get_usb_number
/// take a number alongside an already opened handle.
/// </summary>
[DllImport (dllPath)]
public static extern IntPtr hc_init_usb(int number);
[DllImport (dllPath)]
public static extern short set_usb_number(IntPtr icdev, Int32 number);
[DllImport (dllPath)]
public static extern short get_usb_number(IntPtr icdev, out Int32 number);
/// <summary>
/// Takes the address as a raw byte array rather than a string, so the marshaller adds no ANSI
/// conversion or terminator; the caller builds the bytes exactly as the library reads them.
/// </summary>
[DllImport (dllPath)]
public static extern IntPtr hc_net_init(byte[] ip, uint loc_port);
[DllImport (dllPath)]
public static extern short set_baud(IntPtr icdev, uint baud);
[DllImport (dllPath)]
public static extern short auto_pull(IntPtr icdev);
/// <summary>
/// pin_len comes back as a byte, so the reported length is at most 255. That reported length, not
/// the array size, marks how much of pin was filled.
/// </summary>
[DllImport (dllPath)]
public static extern short dv_getpin(IntPtr icdev,byte voice, byte timeout, out byte pin_len, byte[] pin);
[DllImport (dllPath)]
public static extern short dv_led(IntPtr icdev,byte ledNumber, byte status);
/// <summary>
/// Same shape as dv_getpin: qblen reports how many bytes of qbdata were written, and its byte type
/// caps that count at 255.
/// </summary>
[DllImport (dllPath)]
public static extern short dv_getQBcode(IntPtr icdev,byte timeout, out byte qblen, byte[] qbdata);
[DllImport (dllPath)]
public static extern short dv_setlocnet(IntPtr icdev,byte[] loc_ip,uint loc_port,byte[] gateway,byte[] mask);
[DllImport (dllPath)]
public static extern short dv_setsernet(IntPtr icdev,byte[] server_ip,uint server_port);
/// <summary>
/// The buffers mirror the parameters of dv_setlocnet and dv_setsernet, with mode and both ports
/// returned through out parameters. All four byte arrays must be preallocated, because the native
/// side writes into them.
/// </summary>
[DllImport (dllPath)]
public static extern short dv_srdnet(IntPtr icdev,out byte mode,byte[] loc_ip,out uint loc_port,byte[] gateway,byte[] mask,byte[] server_ip,out uint server_port);
[DllImport (dllPath)]
public static extern short dv_setnetmac(IntPtr icdev,byte[] mac);
[DllImport (dllPath)]
public static extern short dv_srdnetmac(IntPtr icdev,byte[] mac);
[DllImport (dllPath)]
public static extern short dv_setnetmode(IntPtr icdev,byte mode);
[DllImport (dllPath)]
public static extern short dv_reset(IntPtr idcdev);
[DllImport (dllPath)]
public static extern short dv_setnetreadcard(IntPtr icdev,byte mode,byte block_Adr,byte block_Num,byte[] _Key);
[DllImport (dllPath)]
public static extern short dv_srdnetreadcard(IntPtr icdev,out byte mode,out byte block_Adr,out byte block_Num,byte[] _Key);
[DllImport (dllPath)]
public static extern short lcd_clear(IntPtr icdev);
[DllImport (dllPath)]
public static extern short lcd_display(IntPtr icdev,byte line,byte offset,byte[] disp_buf);
[DllImport (dllPath)]
public static extern short lcd_backlight(IntPtr icdev, byte flag);
[DllImport (dllPath)]
public static extern short lcd_display_zk(IntPtr icdev,byte line,byte offset,byte len,byte[] disp_buf);
[DllImport (dllPath)]
public static extern short get_status(IntPtr icdev, out short state);
[DllImport (dllPath)]
public static extern short dv_beep(IntPtr icdev, short time);
/// <summary>
/// offset and len are shorts, so neither can exceed 32767. data_buffer must hold len bytes both for
/// this write and for the matching srd_eeprom read.
/// </summary>
[DllImport (dllPath)]
public static extern short swr_eeprom(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short srd_eeprom(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short srd_snr(IntPtr icdev, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short rf_select_protocal(IntPtr icdev, byte protype);
[DllImport (dllPath)]
public static extern short dv_convert(IntPtr icdev,byte rw, out byte rap, byte wap);
[DllImport (dllPath)]
public static extern short turn_on(IntPtr icdev);
[DllImport (dllPath)]
public static extern short turn_off(IntPtr icdev);

/// <summary>
/// Private, and in this class called only by GetErrMsg. The ushort result is used there as the
/// count of valid bytes in byMsg.
/// </summary>
[DllImport(dllPath, EntryPoint = "getErrMsg")]
private static extern ushort getErrMsg(Int16 st, Int32 lg, Byte[] byMsg);
/// <summary>
/// The public arguments arrive as lg then st, and they are handed to the native call as st then lg,
/// which matches the private declaration's order. For example, a native reply of 12 single-byte
/// characters gives len 12 and a 12-character string.
/// </summary>
public static string GetErrMsg(int lg, short st)
{
    // A fixed 128-byte buffer owned by this method; the native side receives only its pointer, so
    // the call itself gives it no way to learn the size.
    byte[] byMsg = new byte[128];
    // The returned count decides how much of byMsg is decoded; any bytes past it are ignored.
    ushort len = getErrMsg(st, lg, byMsg);
    // Encoding.Default is the system ANSI code page on .NET Framework and UTF-8 on .NET Core, so
    // the same bytes can decode differently depending on the runtime. A count of 0 yields an empty
    // string, and any count above 128 makes GetString throw ArgumentOutOfRangeException.
    return Encoding.Default.GetString(byMsg, 0, len);
}

/// <summary>
/// Takes no device handle; the key, source and destination buffers are all the call receives.
/// ptrDest must be preallocated to hold the output produced from msgLen source bytes.
/// </summary>
[DllImport (dllPath)]
public static extern short ic_encrypt(byte[] key,byte[] ptrSource,ushort msgLen,byte[] ptrDest);
[DllImport (dllPath)]
public static extern short ic_decrypt(byte[] key,byte[] ptrSource,ushort msgLen,byte[] ptrDest);
/// <summary>
/// asc_hex and hex_asc also work only on the buffers given to them. Both arrays travel as raw
/// pointers, so the output array must be sized for the converted length implied by pair_len or
/// length.
/// </summary>
[DllImport (dllPath)]
public static extern short asc_hex(byte[] asc, byte[] hex, int pair_len);
[DllImport (dllPath)]
public static extern short hex_asc(byte[] hex, byte[] asc, int length);

[DllImport (dllPath)]
public static extern short chk_card(IntPtr icdev);
[DllImport (dllPath)]
public static extern short dv_offline(IntPtr icdev);
[DllImport (dllPath)]
public static extern short dv_set_chek_type(IntPtr icdev,byte type);

[DllImport (dllPath)]
public static extern short rf_reset(IntPtr icdev, ushort _Msec);
/// <summary>
/// TagType comes back through a pointer to the caller's Int16, separate from the return value,
/// which stays the status code.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_request(IntPtr icdev, byte _Mode, out Int16 TagType);
/// <summary>
/// The serial comes back as a single UInt32, the same type rf_select takes by value, so the output
/// of one can be passed straight to the other. rf_anticoll2 and rf_select2 pair up the same way.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_anticoll(IntPtr icdev, byte _Bcnt, out UInt32 _Snr);
[DllImport (dllPath)]
public static extern short rf_select(IntPtr icdev,UInt32 _Snr, out byte _Size);
/// <summary>
/// Unlike rf_anticoll, this call writes the serial into a caller-supplied byte array and returns no
/// length. rf_scard below adds an out snrlen that reports how many bytes were written.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_card(IntPtr icdev, byte _Mode, byte[] _Snr);
[DllImport (dllPath)]
public static extern short rf_anticoll2(IntPtr icdev, byte _Bcnt, out UInt32 _Snr);
[DllImport (dllPath)]
public static extern short rf_select2(IntPtr icdev, UInt32 _Snr, out byte _Size);
[DllImport (dllPath)]
public static extern short rf_scard(IntPtr icdev, byte _Mode,byte[] _Snr,out byte snrlen);
[DllImport (dllPath)]
public static extern short rf_card_7uid(IntPtr icdev, byte _Mode,byte[] _Snr);
[DllImport (dllPath)]
public static extern short rf_card_7uid_hex(IntPtr icdev, byte _Mode, byte[] _Snr);
[DllImport (dllPath)]
public static extern short rf_halt (IntPtr icdev);
/// <summary>
/// Key material is passed as raw bytes here. rf_load_key_hex takes the key as a string instead,
/// which the default marshalling sends as a null-terminated ANSI copy, so any native write to it
/// never reaches the caller.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_load_key(IntPtr icdev, byte _Mode, byte _SecNr, byte[] _NKey);
[DllImport (dllPath)]
public static extern short rf_load_key_hex(IntPtr icdev, byte _Mode, byte _SecNr,string _NKey);
[DllImport (dllPath)]
public static extern short rf_authentication(IntPtr icdev, byte _Mode, byte _SecNr);
[DllImport (dllPath)]
public static extern short rf_authentication_2(IntPtr icdev, byte _Mode, byte KeyNr, byte Adr);
[DllImport (dllPath)]
public static extern short rf_authentication_key(IntPtr icdev, byte _Mode, byte _BlockNr, byte[] _Key);
[DllImport (dllPath)]
public static extern short rf_authentication_key_hex(IntPtr icdev, byte _Mode, byte _BlockNr,string _Key);
[DllImport (dllPath)]
public static extern short rf_read(IntPtr icdev, byte _Adr, byte[] _Data);
[DllImport (dllPath)]
public static extern short rf_read_hex(IntPtr icdev, byte _Adr, byte[] _Data);
[DllImport (dllPath)]
public static extern short rf_write(IntPtr icdev, byte _Adr, byte[] _Data);
[DllImport (dllPath)]
public static extern short rf_write_hex(IntPtr icdev, byte _Adr, string _Data);
/// <summary>
/// rf_initval, rf_readval, rf_increment and rf_decrement all carry the value as an unsigned 32-bit
/// integer, so the managed side cannot express a negative amount.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_initval(IntPtr icdev, byte _Adr, uint _Value);
[DllImport (dllPath)]
public static extern short rf_readval(IntPtr icdev, byte _Adr, out uint _Value);
[DllImport (dllPath)]
public static extern short rf_increment(IntPtr icdev, byte _Adr, uint _Value);
[DllImport (dllPath)]
public static extern short rf_decrement(IntPtr icdev, byte _Adr, uint _Value);
/// <summary>
/// Two key arrays are passed by pointer and five single-byte values by value. Apart from its
/// status, the function has no output parameters.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_changeb3(IntPtr icdev, byte _SecNr, byte[] _KeyA, byte _B0, byte _B1, byte _B2, byte _B3, byte _Bk, byte[] _KeyB);

/// <summary>
/// The ulc and ulev authentication pairs follow the rf_load_key pattern: one byte[] form and one
/// string form, which the marshaller converts to a null-terminated ANSI copy.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_authentication_ulc_key(IntPtr icdev, byte[] _Key);
[DllImport (dllPath)]
public static extern short rf_authentication_ulc_key_hex(IntPtr icdev, string _Key);
[DllImport (dllPath)]
public static extern short rf_authentication_ulev_key(IntPtr icdev, byte[] _Key);
[DllImport (dllPath)]
public static extern short rf_authentication_ulev_key_hex(IntPtr icdev, string _Key);
[DllImport (dllPath)]
public static extern short rf_read_ulc(IntPtr icdev, byte _Adr, byte[] _Data);
[DllImport (dllPath)]
public static extern short rf_read_ulc_hex(IntPtr icdev, byte _Adr, byte[] _Data);
[DllImport (dllPath)]
public static extern short rf_write_ulc(IntPtr icdev, byte _Adr, byte[] _Data);
[DllImport (dllPath)]
public static extern short rf_write_ulc_hex(IntPtr icdev, byte _Adr, string _Data);
[DllImport (dllPath)]
public static extern short rf_changekey_ulc(IntPtr icdev, byte[] _Key);
[DllImport (dllPath)]
public static extern short rf_changekey_ulc_hex(IntPtr icdev, string _Key);

/// <summary>
/// Returns Int16, which is the same type as short, so it behaves like every other status here. rlen
/// is a byte, which caps the reported reply in rbuff at 255 bytes.
/// </summary>
[DllImport (dllPath)]
public static extern Int16 rf_pro_reset(IntPtr icdev, out byte rlen, byte[] rbuff);
[DllImport (dllPath)]
public static extern short rf_pro_reset_hex(IntPtr icdev, out byte rlen, byte[] rbuff);    
/// <summary>
/// The send and receive lengths are UInt32 here, wider than rf_pro_send's byte slen. rlen reports
/// how much of rbuff was filled, so rbuff must be allocated before the call with room for the
/// largest expected reply.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_pro_trn(IntPtr icdev, UInt32 slen, byte[] sbuff, out UInt32 rlen,byte[]rbuff);
/// <summary>
/// Keeps an explicit slen even though sbuff is a string. The marshaller adds a terminator to the
/// ANSI copy but does not compare slen with the string's length.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_pro_trn_hex(IntPtr icdev, UInt32 slen, string sbuff, out UInt32 rlen,byte[]rbuff);
/// <summary>
/// A byte slen limits one command to 255 bytes; rf_pro_send_l takes a UInt32 instead. No reply
/// length comes back, so these arguments do not tell the caller how much of rbuff was written.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_pro_send(IntPtr icdev, byte slen,byte[] sbuff, byte[] rbuff);
/// <summary>
/// Takes no length at all: the null terminator added during ANSI marshalling is the only end marker
/// the native side receives.
/// </summary>
[DllImport (dllPath)]
public static extern short rf_pro_send_hex(IntPtr icdev, string sbuff, byte[] rbuff);
[DllImport (dllPath)]
public static extern short rf_pro_send_l(IntPtr icdev, UInt32 slen, byte[] sbuff, byte[] rbuff);
[DllImport (dllPath)]
public static extern short rf_pro_send_l_hex(IntPtr icdev, string sbuff, byte[] rbuff);
[DllImport (dllPath)]
public static extern short rf_pro_halt(IntPtr icdev);
//TYPE B CARD
[DllImport (dllPath)]
public static extern short rf_request_b(IntPtr icdev,byte _Afi,byte _Param,byte[] ATQB);
[DllImport (dllPath)]
public static extern short rf_slotmarker(IntPtr icdev,byte _N,byte[] ATQB);
[DllImport (dllPath)]
public static extern short rf_attrib(IntPtr icdev,byte[] PUPI,byte CID,byte _BrTx,byte _BrRx);
[DllImport (dllPath)]
public static extern short rf_haltb(IntPtr icdev,byte[] PUPI);


/// <summary>
/// Each track has its own out byte length, so each reported count is at most 255. All three data
/// arrays are passed as pointers without sizes.
/// </summary>
[DllImport (dllPath)]   
public static extern short read_magnetic_card(IntPtr icdev,byte timeout,out byte track1_len, byte[] track1_data,
											  out byte track2_len,byte[] track2_data ,out byte track3_len,byte[] track3_data );

/// <summary>
/// The 24cXX functions share one shape: shorts for offset and len (up to 32767), a data_buffer that
/// is read into or written from, and a chk_ call that takes only the handle.
/// </summary>
[DllImport (dllPath)]
public static extern short swr_24c01a(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c01a(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c01a(IntPtr icdev);
[DllImport(dllPath)]
public static extern short swr_24c02(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c02(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c02(IntPtr icdev);
[DllImport(dllPath)]
public static extern short swr_24c04(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c04(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c04(IntPtr icdev);
[DllImport(dllPath)]
public static extern short swr_24c08(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c08(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c08(IntPtr icdev);
[DllImport(dllPath)]
public static extern short swr_24c16(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c16(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c16(IntPtr icdev);
[DllImport(dllPath)]
public static extern short swr_24c32(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c32(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c32(IntPtr icdev);
[DllImport(dllPath)]
public static extern short swr_24c64(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c64(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c64(IntPtr icdev);
[DllImport(dllPath)]
public static extern short swr_24c128(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c128(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c128(IntPtr icdev);
[DllImport(dllPath)]
public static extern short swr_24c256(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c256(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c256(IntPtr icdev);
/// <summary>
/// From 24c512 onward, offset and len widen to int. These are the only members of the family that
/// can pass values above 32767.
/// </summary>
[DllImport(dllPath)]
public static extern short swr_24c512(IntPtr icdev, int offset, int len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c512(IntPtr icdev, int offset, int len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c512(IntPtr icdev);
[DllImport(dllPath)]
public static extern short swr_24c1024(IntPtr icdev, int offset, int len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srd_24c1024(IntPtr icdev, int offset, int len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short chk_24c1024(IntPtr icdev);

[DllImport(dllPath)]
public static extern short chk_45d041(IntPtr icdev);
/// <summary>
/// This pair addresses memory by page plus offset, and its len is unsigned 16-bit, so one call can
/// request up to 65535 bytes.
/// </summary>
[DllImport(dllPath)]
public static extern short srd_45d041(IntPtr icdev, short page, short offset,ushort len, byte[] data_buffer);
[DllImport(dllPath)]
public static extern short swr_45d041(IntPtr icdev, short page, short offset,ushort len, byte[] data_buffer);

[DllImport (dllPath)] 
public static extern short srd_4428(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)] 
public static extern short swr_4428(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short rdwpb_4428(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)] 
public static extern short wrwpb_4428(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short pwr_4428(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short csc_4428(IntPtr icdev, short len, byte[] data_buffer);
[DllImport (dllPath)] 
public static extern short wsc_4428(IntPtr icdev, short len, byte[] data_buffer);
[DllImport (dllPath)] 
public static extern short rsc_4428(IntPtr icdev, short len, byte[] data_buffer);
/// <summary>
/// rsct_4428 and rsct_4442 return their counter through an out short, separate from the status in
/// the return value.
/// </summary>
[DllImport (dllPath)] 
public static extern short rsct_4428(IntPtr icdev, out short counter);
[DllImport (dllPath)] 
public static extern short chk_4428(IntPtr icdev);

[DllImport (dllPath)] 
public static extern short srd_4442(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)] 
public static extern short swr_4442(IntPtr icdev, short offset, short len, byte[] data_buffer);
/// <summary>
/// prd_4442 takes a length but no offset, unlike srd_4442 and pwr_4442.
/// </summary>
[DllImport (dllPath)]
public static extern short prd_4442(IntPtr icdev, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short pwr_4442(IntPtr icdev, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)] 
public static extern short csc_4442(IntPtr icdev,short len,byte[] data_buffer);
[DllImport (dllPath)] 
public static extern short wsc_4442(IntPtr icdev, short len, byte[] data_buffer);
[DllImport (dllPath)] 
public static extern short rsc_4442(IntPtr icdev, short len, byte[] data_buffer);
[DllImport (dllPath)] 
public static extern short rsct_4442(IntPtr icdev, out short counter);
[DllImport (dllPath)] 
public static extern short chk_4442(IntPtr icdev);

[DllImport(dllPath)]
public static extern short cpu_reset(IntPtr icdev, out byte rlen,byte[] rbuffer);				// 复位
[DllImport(dllPath)]
public static extern short cpu_reset_hex(IntPtr icdev, out byte rlen,byte[] rbuffer);    
[DllImport(dllPath)]
public static extern short cpu_protocol(IntPtr icdev, UInt32 slen,byte[] sbuffer,out UInt32 rlen,byte[] rbuffer);
/// <summary>
/// Unlike rf_pro_trn_hex, this hex form takes sbuffer as a byte array. No string marshalling
/// happens and no terminator is added, so slen is the only length the native side sees.
/// </summary>
[DllImport(dllPath)]
public static extern short cpu_protocol_hex(IntPtr icdev, UInt32 slen,byte[] sbuffer,out UInt32 rlen,byte[] rbuffer);

/// <summary>
/// Every sam_slt_ call carries a CardType byte after the handle, so the choice travels with each
/// call; this class stores none of it.
/// </summary>
[DllImport(dllPath)]
public static extern short sam_slt_power_on(IntPtr icdev, byte CardType);
[DllImport(dllPath)]
public static extern short sam_slt_power_down(IntPtr icdev, byte CardType);
/// <summary>
/// sam_slt_reset reports its reply length as a UInt32, which is wider than cpu_reset's byte rlen.
/// </summary>
[DllImport(dllPath)]
public static extern short sam_slt_reset(IntPtr icdev, byte CardType,out UInt32 rlen, byte[] rbuffer);    
[DllImport(dllPath)]
public static extern short sam_slt_reset_hex(IntPtr icdev, byte CardType,out UInt32 rlen, byte[] rbuffer);    
[DllImport(dllPath)]
public static extern short sam_slt_protocol(IntPtr icdev, byte CardType,UInt32 slen,byte[]sbuffer,out UInt32 rlen,   byte[]rbuffer);
[DllImport(dllPath)]
public static extern short sam_slt_protocol_hex(IntPtr icdev, byte CardType,UInt32 slen, string sbuffer, out UInt32 rlen, byte[]rbuffer);
[DllImport(dllPath)]
public static extern short sam_slt_send(IntPtr icdev, byte CardType,byte slen,byte[] sbuffer, byte[] rbuffer);
[DllImport(dllPath)]
public static extern short sam_slt_send_hex(IntPtr icdev,byte CardType,string sbuffer,byte[]rbuffer);
[DllImport(dllPath)]
public static extern short sam_slt_send_l(IntPtr icdev, byte CardType,UInt32 slen,byte[] sbuffer, byte[] rbuffer);
[DllImport(dllPath)]
public static extern short sam_slt_send_l_hex(IntPtr icdev, byte CardType,string sbuffer, byte[] rbuffer); 
[DllImport(dllPath)]
public static extern short set_card_baud(IntPtr icdev, byte CardType, byte BaudCode);

/// <summary>
/// Six output arrays, each written through its own pointer. None has a length parameter, so every
/// array must be allocated large enough for its field before the call.
/// </summary>
[DllImport (dllPath)]
public static extern short ReadSocialSecurityCardInfo(IntPtr icdev, byte[] cardNo, byte[] name, byte[] sex, byte[] nation, byte[] id, byte[] birthday); 
[DllImport (dllPath)]
public static extern short ReadHealthCardInfo(IntPtr icdev, byte[] cardNo); 
[DllImport (dllPath)]
public static extern short hcReadBankCardNo(IntPtr icdev, byte[] bankNo);

//2代身份证
[DllImport (dllPath)]
public static extern short hc_ID_Read(IntPtr icdev);
/// <summary>
/// The hc_ID_Get functions take no device handle, so whatever they write comes from state held
/// inside the native library, not from their arguments; among this group, only hc_ID_Read takes the
/// handle. Each getter reports its length through an Int32 strLen.
/// </summary>
[DllImport (dllPath)]
public static extern short hc_ID_GetName(byte[] pName, out Int32 strLen);//姓名
[DllImport (dllPath)]
public static extern short hc_ID_GetSex(byte[] pSex, out Int32 strLen);//性别
[DllImport (dllPath)]
public static extern short hc_ID_GetNation(byte[] pNation, out Int32 strLen);//民族
[DllImport (dllPath)]
public static extern short hc_ID_GetBirthday(byte[] pBirthday, out Int32 strLen);//出生日期
[DllImport (dllPath)]
public static extern short hc_ID_GetAddress(byte[] pAddress, out Int32 strLen);//住址
[DllImport (dllPath)]
public static extern short hc_ID_GetNumber(byte[] pNumber, out Int32 strLen);//身份证编号
[DllImport (dllPath)]
public static extern short hc_ID_GetDepartment(byte[] pDepartment, out Int32 strLen);//发证机关
[DllImport (dllPath)]
public static extern short hc_ID_GetExpiryDate(byte[] pExpiryDate, out Int32 strLen);//证件有效开始日期及结束日期
/// <summary>
/// The path is a string, marshalled as a null-terminated ANSI copy, so characters outside the
/// system code page may not reach the native side intact.
/// </summary>
[DllImport (dllPath)]
public static extern short hc_ID_GetPhoto_Bmp(string pPath); //图像数据
[DllImport (dllPath)]
private static extern short hc_ID_GetFingerprint(byte[] pFingerprint, out Int32 strLen);//指纹数据
/// <summary>
/// Takes no arguments, like the getters, so it acts only on state inside the library.
/// </summary>
[DllImport (dllPath)]
public static extern short hc_ID_ClearInfo();





/// <summary>
/// [Out] states the direction of samId explicitly. A byte array is blittable and pinned anyway, so
/// native writes reach the caller's array with or without the attribute, just as with the unmarked
/// arrays elsewhere.
/// </summary>
[DllImport(dllPath)]
public static extern short hc_GetSAMID(IntPtr icdev, [Out]byte[] samId, out Int32 strLen);
[DllImport(dllPath)]
public static extern short hc_ID_GetCardNumber(IntPtr icdev, [Out]byte[] IDCardNumber);

//102卡操作函数
//Long ZONE操作函数
[DllImport (dllPath)]
public static extern short srd_102(IntPtr icdev, short zone, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short swr_102(IntPtr icdev, short zone, short offset, short len, byte[] data_buffer);
/// <summary>
/// ser_102 carries zone, offset and len but neither a buffer nor a counter.
/// </summary>
[DllImport (dllPath)]
public static extern short ser_102(IntPtr icdev, short zone, short offset, short len);
/// <summary>
/// csc_102, rsc_102 and wsc_102 take no zone, while the Short ZONE forms below do.
/// </summary>
[DllImport (dllPath)]
public static extern short csc_102(IntPtr icdev, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short rsc_102(IntPtr icdev, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short wsc_102(IntPtr icdev, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short rsct_102(IntPtr icdev, out short counter);
//Short ZONE操作函数
[DllImport (dllPath)]
public static extern short cesc_102(IntPtr icdev, short zone, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short resc_102(IntPtr icdev, short zone, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short wesc_102(IntPtr icdev, short zone, short len, byte[] data_buffer);
/// <summary>
/// resct_102 reads a counter for a given zone; rsct_102 above takes no zone.
/// </summary>
[DllImport (dllPath)]
public static extern short resct_102(IntPtr icdev, short zone, out short counter);

//其他操作函数
[DllImport (dllPath)]
public static extern short clrpr_102(IntPtr icdev, short zone);
[DllImport (dllPath)]
public static extern short clrrd_102(IntPtr icdev, short zone);
[DllImport (dllPath)]
public static extern short fakefus_102(IntPtr icdev, short mode);
[DllImport (dllPath)]
public static extern short psnl_102(IntPtr icdev);
//芯卡读写
[DllImport (dllPath)]
public static extern short chk_102(IntPtr icdev);

//1604卡操作函数
//Long ZONE操作函数
[DllImport (dllPath)]
public static extern short srd_1604(IntPtr icdev, short zone, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short swr_1604(IntPtr icdev, short zone, short offset, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short ser_1604(IntPtr icdev, short zone, short offset, short len);
/// <summary>
/// Unlike their 102 counterparts, csc_1604, rsc_1604, wsc_1604 and rsct_1604 all take a zone.
/// </summary>
[DllImport (dllPath)]
public static extern short csc_1604(IntPtr icdev, short zone, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short rsc_1604(IntPtr icdev, short zone, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short wsc_1604(IntPtr icdev, short zone, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short rsct_1604(IntPtr icdev, short zone, out short counter);
//Short ZONE操作函数
[DllImport (dllPath)]
public static extern short cesc_1604(IntPtr icdev, short zone, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short resc_1604(IntPtr icdev, short zone, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short wesc_1604(IntPtr icdev, short zone, short len, byte[] data_buffer);
[DllImport (dllPath)]
public static extern short resct_1604(IntPtr icdev, short zone, out short counter);
//其他操作函数
[DllImport (dllPath)]
public static extern short clrpr_1604(IntPtr icdev, short zone);
[DllImport (dllPath)]
public static extern short clrrd_1604(IntPtr icdev, short zone);
[DllImport (dllPath)]
public static extern short fakefus_1604(IntPtr icdev, short mode);
[DllImport (dllPath)]
public static extern short psnl_1604(IntPtr icdev);
//其他功能 
[DllImport (dllPath)]
public static extern short chk_1604(IntPtr icdev);


//1608Ul卡
[DllImport(dllPath)]
public static extern short reset_1608(IntPtr icdev,short len,byte[] data_buffer);//复位1608卡
[DllImport(dllPath)]
public static extern short srd_1608(IntPtr icdev,short zone,short offset,short len,byte[] data_buffer);//Long ZONE读
/// <summary>
/// Declared with out byte, so the native side receives the address of one byte variable and the
/// caller gets back a single byte, whatever len says. rsct_1608 and rac_1608, and srfus_153,
/// rac_153, rdcr_153 and rsct_153, are declared the same way.
/// </summary>
[DllImport(dllPath)]
public static extern short srfus_1608(IntPtr icdev,short len,out byte data_buffer);
[DllImport(dllPath)]
public static extern short swr_1608(IntPtr icdev,short zone,short offset,short len,byte[] data_buffer);//Long ZONE写
/// <summary>
/// The 1608 Short ZONE calls take both a zone and an rw value as shorts, along with len.
/// </summary>
[DllImport(dllPath)]
public static extern short csc_1608(IntPtr icdev,short zone,short len,short rw,byte[] data_buffer);//Short ZONE改变计数值
[DllImport(dllPath)]
public static extern short psnl_1608(IntPtr icdev);//禁止1608加密
[DllImport(dllPath)]
public static extern short wsc_1608(IntPtr icdev,short zone,short len,short rw,byte[] data_buffer);//写Short ZONE
[DllImport(dllPath)]
public static extern short rsc_1608(IntPtr icdev,short zone,short len,short rw,byte[] data_buffer);//读Short ZONE
[DllImport(dllPath)]
public static extern short rsct_1608(IntPtr icdev,short zone,short len,short rw,out byte data_buffer);//读Short ZONE计数值
[DllImport(dllPath)]
public static extern short rac_1608(IntPtr icdev,short zone,short len,out byte data_buffer);//访问条件码
[DllImport(dllPath)]
public static extern short wac_1608(IntPtr icdev,short zone,short len,byte[] data_buffer);//写访问条件码
[DllImport(dllPath)]
public static extern short chk_1608(IntPtr icdev);//检测1608卡
[DllImport(dllPath)]
public static extern short srdconfig_1608(IntPtr icdev,short offset,short len,byte[] data_buffer);//读配置
[DllImport(dllPath)]
public static extern short swrconfig_1608(IntPtr icdev,short offset,short len,byte[] data_buffer);//写配置


//153
[DllImport(dllPath)]
public static extern short reset_153(IntPtr icdev,short len,byte[] data_buffer); 
[DllImport(dllPath)]
public static extern short chk_153(IntPtr icdev); 
[DllImport(dllPath)]
public static extern short srd_153(IntPtr icdev,short zone,short offset,short len,byte[] data_buffer);
[DllImport(dllPath)]
public static extern short swr_153(IntPtr icdev,short zone,short offset,short len,byte[] data_buffer);
[DllImport(dllPath)]
public static extern short srdconfig_153(IntPtr icdev,short offset,short len,byte[] data_buffer); 
[DllImport(dllPath)]
public static extern short swrconfig_153(IntPtr icdev,short offset,short len,byte[] data_buffer);
[DllImport(dllPath)]
public static extern short rac_153(IntPtr icdev,short zone,short len,out byte data_buffer);//读访问条件码
[DllImport(dllPath)]
public static extern short wac_153(IntPtr icdev,short zone,short len,byte[] data_buffer);//写访问条件码
[DllImport(dllPath)]
public static extern short rdcr_153(IntPtr icdev,short len,out byte data_buffer);//读当前密码错误次数
[DllImport(dllPath)]
public static extern short wdcr_153(IntPtr icdev,short len,byte[] data_buffer);//写当前密码错误次数
/// <summary>
/// The 153 Short ZONE calls select by psw_set and rw instead of by zone. rsct_153 returns through
/// an out byte, as described for srfus_1608.
/// </summary>
[DllImport(dllPath)]
public static extern short csc_153(IntPtr icdev,short psw_set,short rw,short len,byte[] data_buffer);//改变Short ZONE计数值
[DllImport(dllPath)]
public static extern short rsc_153(IntPtr icdev,short psw_set,short rw,short len,byte[] data_buffer);//读Short ZONE
[DllImport(dllPath)]
public static extern short wsc_153(IntPtr icdev,short psw_set,short rw,short len,byte[] data_buffer);//写Short ZONE
[DllImport(dllPath)]
public static extern short rsct_153(IntPtr icdev,short psw_set,short rw,short len,out byte data_buffer);//读Short ZONE改变值
[DllImport(dllPath)]
public static extern short srfus_153(IntPtr icdev,short len,out byte data_buffer);//读熔丝状态
/// <summary>
/// swfus_153 passes its value as one byte by value, not through a buffer.
/// </summary>
[DllImport(dllPath)]
public static extern short swfus_153(IntPtr icdev,byte data_fus);//写熔丝状态
[DllImport(dllPath)]
public static extern short psnl_153(IntPtr icdev);//禁止153加密

//远距离读卡器操作接口函数
[DllImport(dllPath)]
public static extern int ICC_Reader_Open(String dev_Name);//接口打开
/// <summary>
/// This group refers to its reader by the int that ICC_Reader_Open returns, not by an IntPtr, and
/// returns int rather than short. An int stays 32 bits in a 64-bit process, whereas IntPtr widens
/// to 64 bits.
/// </summary>
[DllImport(dllPath)]
public static extern int ICC_Reader_Close(int ReaderIntPtr);//接口关闭
/// <summary>
/// Response is filled without any returned length, and the marshaller passes it without a size.
/// </summary>
[DllImport(dllPath)]
public static extern int ICC_Reader_PowerOn(int ReaderIntPtr, byte ICC_Slot_No, byte[] Response);
[DllImport(dllPath)]
public static extern int ICC_Reader_PowerOff(int ReaderIntPtr, byte ICC_Slot_No);
[DllImport(dllPath)]
public static extern int ICC_Reader_GetStatus(int ReaderIntPtr, byte ICC_Slot_No);
/// <summary>
/// The command length is an explicit int, while Response_APDU gets no length parameter.
/// </summary>
[DllImport(dllPath)]
public static extern int ICC_Reader_Application(int ReaderIntPtr, byte ICC_Slot_No, int Lenth_of_Command_APDU, byte[] Command_APDU, byte[] Response_APDU);
/// <summary>
/// Takes no reader at all, only an output buffer.
/// </summary>
[DllImport(dllPath)]
public static extern int ICC_Reader_Libinfo(Byte[] info);//返回版本信息

////////////////////标准15693接口函数////////////////////////////
[DllImport(dllPath)]
public static extern short rf_config_mode(IntPtr icdev,byte cardtype,byte _Mode);//改变  ISO15693-3/ISO14443-3协议（卡的类型) 
/// <summary>
/// The ISO15693 calls here pass the uid as a byte array. Select_Flag, Address_Flag and the other
/// flags go through as single bytes, with no managed interpretation.
/// </summary>
[DllImport(dllPath)]
public static extern short rf_inventory(IntPtr icdev,byte afi_flag,byte afi,byte slot_Flag,byte[] card_info);//单卡防冲突命令
 [DllImport(dllPath)]
public static extern short rf_select_uid(IntPtr icdev,byte[] uid);//选择卡
 [DllImport(dllPath)]
public static extern short rf_reset_to_ready(IntPtr icdev,byte Select_Flag,byte Address_Flag,byte[] uid);//复位到ready状态
 [DllImport(dllPath)]
public static extern short rf_stay_quiet(IntPtr icdev,byte[] uid);//改变卡的状态
 [DllImport(dllPath)]
public static extern short rf_get_sysinfo(IntPtr icdev,byte Select_Flag,byte Address_Flag,byte[] uid,byte[] sysinfo);//读系统信息 
/// <summary>
/// startblock and blocknum are bytes, so one request spans at most 255 blocks. _Data must be sized
/// for every block requested.
/// </summary>
[DllImport(dllPath)]
public static extern short rf_read_mulblock(IntPtr icdev,byte Select_Flag,byte Address_Flag,byte Option_Flag,byte[] uid,byte startblock,byte blocknum,byte[] _Data);//读多块数据
 [DllImport(dllPath)]
public static extern short rf_write_mulblock(IntPtr icdev,byte Select_Flag,byte Address_Flag,byte[] uid,byte startblock,byte blocknum,byte[] _Data);//写多块数据
 [DllImport(dllPath)]
public static extern short rf_lock_block(IntPtr icdev,byte Select_Flag,byte Address_Flag,byte[] uid,byte block);//锁块
 [DllImport(dllPath)]
public static extern short rf_write_AFI(IntPtr icdev,byte Select_Flag,byte Address_Flag,byte[] uid,byte afi);//写AFI
 [DllImport(dllPath)]
public static extern short rf_write_DSFID(IntPtr icdev,byte Select_Flag,byte Address_Flag,byte[] uid,byte dsfid);//写 DSFID
 [DllImport(dllPath)]
public static extern short rf_lock_DSFID(IntPtr icdev,byte Select_Flag,byte Address_Flag,byte[] uid);//锁 DSFID
 [DllImport(dllPath)]
public static extern short rf_get_mulblock_security(IntPtr icdev,byte Select_Flag,byte Address_Flag,byte[] uid,byte startblock,byte blocknum,byte[] security);//读多块安全状态
 [DllImport(dllPath)]
public static extern short rf_lock_AFI(IntPtr icdev,byte Select_Flag,byte Address_Flag,byte[] uid);//锁AFI
 [DllImport(dllPath)]
public static extern short rf_set_EAS(IntPtr icdev,byte mode);//设置EAS
 [DllImport(dllPath)]
public static extern short rf_clear_EAS(IntPtr icdev,byte mode);//清EAS
 [DllImport(dllPath)]
public static extern short rf_lock_EAS(IntPtr icdev,byte mode);//锁EAS
//////////////////////////////////  扩展的15693指令///////////////////////////////////////
 [DllImport(dllPath)]
public static extern short rf_15693_query(IntPtr icdev,byte mode,out byte uidnumber,byte[] uid);//(N卡)盘点当前区域所有ISO15693卡
 /// <summary>
 /// The extended form drops the Select and Address flags and keeps only the uid array alongside the
 /// block range.
 /// </summary>
 [DllImport(dllPath)]
public static extern short rf_15693_read_block(IntPtr icdev,byte[]uid,byte startblock,byte blocknum,byte[] data);//连续多块读数据
 [DllImport(dllPath)]
public static extern short rf_15693_write_block(IntPtr icdev,byte[]uid,byte startblock,byte blocknum,byte[] data);//连续多块写数据
 [DllImport(dllPath)]
public static extern short rf_15693_lock_block(IntPtr icdev,byte[]uid,byte block);//指定UID卡对应节点或指定单块锁卡
 [DllImport(dllPath)]
public static extern short rf_15693_write_afi(IntPtr icdev,byte [] uid,byte afi);//指定UID卡对应节点或指定单块写afi
 [DllImport(dllPath)]
public static extern short rf_15693_lock_afi(IntPtr icdev,byte [] uid);//指定UID卡对应节点或指定单块锁afi
 [DllImport(dllPath)]
public static extern short rf_15693_write_dsfid(IntPtr icdev,byte []uid,byte dsfid);//指定UID卡对应节点或指定单块写DSFID
 [DllImport(dllPath)]
public static extern short rf_15693_lock_dsfid(IntPtr icdev,byte [] uid);//指定UID卡对应节点或指定单块锁DSFID
 [DllImport(dllPath)]
public static extern short rf_15693_read_info(IntPtr icdev,byte[] uid,byte[] data);//获取卡的UID、DSFID、AFI、IC等信息
 [DllImport(dllPath)]
private static extern short rf_15693_send_cmd(IntPtr icdev,byte cmdLen,byte[] cmd,short timeout,byte maxReLen,byte[] data,out byte dataLen);//发送标准Iso-15693命令
 [DllImport(dllPath)]
public static extern short rf_15693_default_config(IntPtr icdev);//Iso15693参数恢复为默认参数
 /// <summary>
 /// rf_15693_set_config and rf_15693_get_config use the same six settings in the same order: set
 /// passes them by value and get returns them through out bytes, so values read can be written back
 /// position for position.
 /// </summary>
 [DllImport(dllPath)]
public static extern short rf_15693_set_config(IntPtr icdev,byte cmdMode,byte afiCtrl,byte uidSendMode,byte tagStatus,byte beepState,byte afi);
 [DllImport(dllPath)]
public static extern short rf_15693_get_config(IntPtr icdev,out byte cmdMode,out byte afiCtrl,out byte uidSendMode,out byte tagStatus,out byte beepState,out byte afi);
 [DllImport(dllPath)]
public static extern short rf_15693_rf_ctrl(IntPtr icdev,byte rfCtrl);//控制射频模块状态
 [DllImport(dllPath)]
public static extern short rf_15693_set_power(IntPtr icdev,byte ant,byte pwr);//设置天线高频发射功率
 [DllImport(dllPath)]
public static extern short rf_15693_get_ver(IntPtr icdev,byte[] ver);//获取版本信息
 /// <summary>
 /// blockNumbers is an input list of blockCount bytes, and tagCount comes back through an out byte.
 /// uids and data are filled with no length passed, so both must be sized before the call.
 /// </summary>
 [DllImport(dllPath)]
public static extern short rf_15693_read_direct(IntPtr icdev, byte readMode, byte blockCount,
									 byte[] blockNumbers, out byte tagCount, byte[] uids,
									 byte[] data);
 /// <summary>
 /// tagCount and blockCount are inputs here. Every array, including status, is passed as a pointer
 /// with no length.
 /// </summary>
 [DllImport(dllPath)]
public static extern short rf_15693_write_direct(IntPtr icdev, byte tagCount, byte[] uids,
									  byte blockCount, byte[] blocks, byte[] data, byte[] status);


 /// <summary>
 /// senddatalen is passed by value and datalen comes back through an out Int16, the same type as
 /// short.
 /// </summary>
 [DllImport(dllPath)]
public static extern short rf_15693_test(IntPtr icdev, byte[] senddata, Int16 senddatalen, byte[] data, out Int16 datalen);//射频场强测试

//NTAG2xx相关接口函数
[DllImport(dllPath)]
public static extern short rf_NTAG_getVersion(IntPtr icdev, out Int32 len, byte[] data);
//读取计数器
[DllImport(dllPath)]
public static extern short rf_NTAG_readCounter(IntPtr icdev,byte number, byte[] data);
//NTAG215 (PWD)验证
[DllImport(dllPath)]    
public static extern short rf_NTAG_Authention(IntPtr icdev,byte[] key);
//读Signature信息 
[DllImport(dllPath)]
public static extern short rf_NTAG_readSIG(IntPtr icdev, byte[] data);
[DllImport(dllPath)]    
public static extern short rf_NTAG_read(IntPtr icdev,byte _Adr,byte[] _Data);
[DllImport(dllPath)]    
public static extern short rf_NTAG_read_hex(IntPtr icdev,byte _Adr,byte[] _Data);
[DllImport(dllPath)]    
public static extern short rf_NTAG_write(IntPtr icdev,byte _Adr,byte[] _Data);
[DllImport(dllPath)]    
public static extern short rf_NTAG_write_hex(IntPtr icdev,byte _Adr,string _Data);

//NTAG 2.02D NDEF 相关接口 
[DllImport(dllPath)]
public static extern short rf_Tag_FormatNdef(IntPtr icdev);
/// <summary>
/// pLength comes back through an out ushort, so it can report up to 65535 bytes. pData must be
/// allocated before the call, because the marshaller passes it without a size.
/// </summary>
[DllImport(dllPath)]
public static extern short rf_Tag_ReadNdef(IntPtr icdev, byte[] pData, out ushort pLength);
/// <summary>
/// This call takes pLength by value, so the caller states how much of pData to send.
/// </summary>
[DllImport(dllPath)]
public static extern short rf_Tag_WriteNdef(IntPtr icdev, byte[] pData, ushort pLength);
[DllImport(dllPath)]
public static extern short rf_Tag_CheckNdef(IntPtr icdev, out byte pTagState);
[DllImport(dllPath)]
public static extern short rf_Tag_ResetNdef(IntPtr icdev);
[DllImport(dllPath)]
public static extern short rf_Tag_EraseNdef(IntPtr icdev);
[DllImport(dllPath)]
public static extern short rf_Tag_SetConfigNdef(IntPtr icdev, ushort wConfig, ushort wValue);
/// <summary>
/// rf_Tag_SetConfigNdef and rf_Tag_GetConfigNdef share wConfig as the selector: set passes the
/// value in, and get returns it through an out ushort.
/// </summary>
[DllImport(dllPath)]
public static extern short rf_Tag_GetConfigNdef(IntPtr icdev, ushort wConfig, out ushort pValue);

//uhf接口
[DllImport(dllPath)]    
private static extern short uhf_Get_Hver(IntPtr icdev, byte[] data_buffer);
[DllImport(dllPath)]
private static extern short uhf_Get_Sver(IntPtr icdev, byte[] data_buffer);
[DllImport(dllPath)]
private static extern short uhf_Get_Manufacturer(IntPtr icdev, byte[] data_buffer);
/// <summary>
/// Rssi is a signed byte, so it holds values from -128 to 127. pc, epc and crc are caller buffers,
/// and epcLen tells how much of epc was filled.
/// </summary>
[DllImport(dllPath)]
public static extern short uhf_TAG_Inventory(IntPtr icdev, out sbyte Rssi, byte[] pc, byte[] epc, out byte epcLen, byte[] crc);//盘存卡
[DllImport(dllPath)]
public static extern short uhf_TAG_Select_Set(IntPtr icdev, byte[] EPC, byte epcLen);//设置需要选中的标签传入的字符串
[DllImport(dllPath)]
public static extern short uhf_TAG_Select_Mode(IntPtr icdev, byte Mode);//设置需要选中的标签的模式
/// <summary>
/// uhf_TAG_Read and uhf_TAG_Write share one signature, and both return pc, epc and epcLen in
/// addition to moving data_buffer.
/// </summary>
[DllImport(dllPath)]
public static extern short uhf_TAG_Read(IntPtr icdev, byte[] password, byte memBank, short offset, short len,
											byte[] data_buffer, byte[] pc, byte[] epc, out byte epcLen);//读标签
[DllImport(dllPath)]
public static extern short uhf_TAG_Write(IntPtr icdev, byte[] password, byte memBank, short offset, short len,
											byte[] data_buffer, byte[] pc, byte[] epc, out byte epcLen);//写标签
[DllImport(dllPath)]
public static extern short uhf_TAG_Lock_Set(IntPtr icdev, byte[] password, byte[] data_buffer);//锁定卡
[DllImport(dllPath)]
public static extern short uhf_TAG_Kill(IntPtr icdev, byte[] killpassword);//杀死标签
[DllImport(dllPath)]
private static extern short uhf_TAG_Query_Get(IntPtr icdev, byte[] data_buffer);//控制阅读器空中参数
[DllImport(dllPath)]
private static extern short uhf_TAG_Query_Set(IntPtr icdev, byte[] data_buffer);//控制阅读器空中参数

[DllImport(dllPath)]
public static extern short uhf_TAG_Region_Set(IntPtr icdev, byte regionCode);//设置频道工作区域
/// <summary>
/// uhf_TAG_Channel_Set and uhf_TAG_Channel_Get exchange the same single-byte index: set passes it
/// by value and get returns it through an out byte.
/// </summary>
[DllImport(dllPath)]
public static extern short uhf_TAG_Channel_Set(IntPtr icdev, byte CH_Index);// 设置中国频段跳变频点
[DllImport(dllPath)]
public static extern short uhf_TAG_Channel_Get(IntPtr icdev, out byte CH_Index);//读取中国频段跳变频点
[DllImport(dllPath)]
public static extern short uhf_TAG_HFSS_Set(IntPtr icdev, byte hfss);//设置跳频控制
/// <summary>
/// uhf_TAG_PaPower_Get and uhf_TAG_PaPower_Set both use UInt16, so a value read can be written back
/// unchanged.
/// </summary>
[DllImport(dllPath)]
public static extern short uhf_TAG_PaPower_Get(IntPtr icdev, out UInt16 papower);//读取天线输出功率
[DllImport(dllPath)]
public static extern short uhf_TAG_PaPower_Set(IntPtr icdev, UInt16 papower);//设置天线输出功率
[DllImport(dllPath)]
public static extern short uhf_TAG_CW_Set(IntPtr icdev, byte cw);//设置连续波
/// <summary>
/// uhf_TAG_Modem_Get and uhf_TAG_Modem_Set each take a byte array with no length, so one
/// preallocated array can be read into and then sent back.
/// </summary>
[DllImport(dllPath)]
public static extern short uhf_TAG_Modem_Get(IntPtr icdev, byte[] modemParam);//读取Q值、TARI、频率、谐波
[DllImport(dllPath)]
public static extern short uhf_TAG_Modem_Set(IntPtr icdev, byte[] modemParam);//设置Q值、TARI、频率、谐波
[DllImport(dllPath)]
private static extern short uhf_TAG_Scan_Jammer(IntPtr icdev, byte[] startIndex, byte[] endIndex, byte[] jammer);//扫描干扰
[DllImport(dllPath)]
private static extern short uhf_TAG_Scan_RSSI(IntPtr icdev, byte[] startIndex, byte[] endIndex, byte[] sjmr);//扫描RSSI信号强度
[DllImport(dllPath)]
private static extern short uhf_TAG_NXP_ReadProtect(IntPtr icdev, byte[] killPassword, byte rp);//NXP读写保护操作
[DllImport(dllPath)]
private static extern short uhf_TAG_NXP_ChangeEAS(IntPtr icdev, byte[] killPassword, byte psf);//NXP EAS操作
[DllImport(dllPath)]
private static extern short uhf_TAG_NXP_EAS_Alarm(IntPtr icdev, byte[] easAlarmCode);//NXP EAS警报操作


////////////////////////////////////////////////////////
//////////////////lf系列接口函数/////////////////////////
////////////////////////////////////////////////////////
//设置lf读写器通讯速率
[DllImport(dllPath)]
public static extern short LF_Set_Datarate(IntPtr icdev, short Datarate);
//打开天线
[DllImport(dllPath)]
public static extern short Open_Mod(IntPtr icdev);
//关闭天线
[DllImport(dllPath)]
public static extern short Close_Mod(IntPtr icdev);
//选择page
[DllImport(dllPath)]
public static extern short E5557_Select_Page(IntPtr icdev,short Page_Num);
//读缺省配置
[DllImport(dllPath)]
public static extern short E5557_Read_Free(IntPtr icdev, short len, byte[] data_buffer);
//写缺省配置
[DllImport(dllPath)]
public static extern short E5557_Write_Free(IntPtr icdev, short Page_Num, short Block_Num, short LockBit, byte[] data_buffer);
//写页密码
[DllImport(dllPath)]
public static extern short E5557_Write_Pwd(IntPtr icdev, short Page_Num, short Block_Num, short LockBit, byte[] Password, byte[] data_buffer);
//密码方式读取数据
[DllImport(dllPath)]
public static extern short E5557_Direct_Read(IntPtr icdev, short Page_Num,short Block_Num, short AorBit, byte[] Password, byte[] data_buffer);
//操作A区或B区
[DllImport(dllPath)]
public static extern short E5557_Aor(IntPtr icdev, byte[] Password);
//复位E5557
[DllImport(dllPath)]
public static extern short E5557_Reset_Card(IntPtr icdev);
//读取EM410X系列卡号
[DllImport(dllPath)]
public static extern short Read_EM_Card(IntPtr icdev, byte[] cardId);
//写卡号
[DllImport(dllPath)]
public static extern short Build_EM_Card(IntPtr icdev, byte[] cardId);
//复位EM410X系列卡
[DllImport(dllPath)]
public static extern short Reset_EM_Card(IntPtr icdev);

//EM4305接口函数
//写数据
[DllImport(dllPath)]
public static extern short EM4305_Write(IntPtr icdev, byte addr, byte[] data_buffer);
//双相数据读取
[DllImport(dllPath)]
public static extern short EM4305_Read_Biphase(IntPtr icdev, byte addr, byte[] data_buffer);
//曼切斯特数据读取
[DllImport(dllPath)]
public static extern short EM4305_Read_Manchester(IntPtr icdev, byte addr, byte[] data_buffer);
//登录
[DllImport(dllPath)]
public static extern short EM4305_Login(IntPtr icdev, byte[] pwd);
//保护扇区
[DllImport(dllPath)]
public static extern short EM4305_Protect(IntPtr icdev, byte addr, byte addNumber);
//禁用扇区
[DllImport(dllPath)]
public static extern short EM4305_Disable(IntPtr icdev);
//设置卡模式
[DllImport(dllPath)]
public static extern short EM4305_SetCardMode(IntPtr icdev, byte mode);
//写FDXB动物芯片
[DllImport(dllPath)]
private static extern short EM4305_WriteFDXB(IntPtr icdev, byte[] nation, byte[] country, byte[] trailer, byte islock, byte[] lock_pw);
//写ID芯片
[DllImport(dllPath)]
public static extern short EM4305_WriteIDCard(IntPtr icdev, byte[]ID, byte islock, byte[] lock_pw);



}
}
