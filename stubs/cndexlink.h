// Stand-in for CndexLink.dll and the CNC controller behind it: a small native library for Linux,
// written from the declarations and comments in src/Cndex.vb, that simulates one controller. It is
// not the maker's library. This header holds the device configuration, the shared state and the
// helpers that every part of the stand-in uses.
#pragma once
#include <cstdint>
#include <cstring>
#include <string>
#include <vector>
#include <map>
#include <chrono>
#include <ctime>
#include <algorithm>

// ****************************************
// device configuration (the only fixed answers of the stand-in)
// ****************************************
namespace cfg {
const char CODE_NUMBER[] = "CNDX-STANDIN-01";
const char SW_VERSION[] = "1.0.0";
const int NUM_OPTIONS = 8;                                  // bytes written by GetOptions_C
const uint8_t OPTIONS[NUM_OPTIONS] = {1, 1, 0, 1, 0, 0, 1, 0};
const uint8_t OPTION_LEVELS[NUM_OPTIONS] = {6, 6, 1, 5, 1, 1, 3, 1};
const int NUM_HWKEY = 8;                                    // bytes written by GetHWKey_C
const uint8_t HWKEY[NUM_HWKEY] = {0x43, 0x4E, 0x44, 0x58, 0x00, 0x00, 0x00, 0x01};
const int NUM_RELEASE = 4;
const uint8_t RELEASE[NUM_RELEASE] = {1, 0, 0, 0};
// passwords of security levels 1..6 (SECURITY_LEVEL_C)
const char* const PASSWORDS[7] = {"", "admin", "service", "oemadmin", "oemservice", "useradmin", "user"};
const int NUM_PROCESSES = 2;
const int NUM_AXES = 5;
struct Axis { int16_t process; char name; int16_t type; int16_t iface; };
const Axis AXES[NUM_AXES] = {{1, 'X', 0, 1}, {1, 'Y', 0, 1}, {1, 'Z', 0, 1}, {2, 'U', 0, 1}, {2, 'V', 0, 1}};
const double RAPID_FEED = 10000.0;
const int VAR_SIZE = 1000;                                  // elements per variable code and process
const int TEXT_SIZE = 256;                                  // bytes per text code and process
const int MEM_SIZE = 4096;                                  // bytes per PLC memory area (MemId 1..3)
const int TOOL_RECS = 100, OFFSET_RECS = 100, USER_RECS = 100;
const int TOOL2_RECS = 100, OFFSET2_RECS = 100, ORIGIN2_RECS = 100, USER2_RECS = 100;
const int NUM_GCODES = 16;                                  // shorts written by GetGCode_C
const int NUM_MCODES = 16;                                  // shorts written by GetMCode_C
const int NUM_MSG_KINDS = 4;                                // ints written per array by CheckHistory_C
const int16_t HIDDEN_LEVELS[4] = {6, 6, 6, 6};              // PROGRAM, USER, SYSTEM, OEM
struct Event { int16_t id; int16_t type; const char* name; };
const int NUM_EVENTS = 3;
const Event EVENTS[NUM_EVENTS] = {{1, 0, "CYCLE_START"}, {2, 0, "CYCLE_END"}, {3, 1, "TOOL_CHANGE"}};
}

#define CNDEX_API extern "C" __attribute__((visibility("default")))
typedef int16_t SHORT;
typedef int32_t INT;

// DLL_INTERFACE_ERR values
const int DLL_INTERFACE_ERR_CLASS = 10;
const int ERR_SERVER_NOT_CREATED = 3;
const int ERR_INVALID_PARAMETER = 4;
const int ERR_UAS_DISABLED_WHEN_RCM_ON = 6;

// every entry point names its error outputs pErrClass and pErrNum
#define FAIL(n) return fail(pErrClass, pErrNum, (n))
#define OK() return ok(pErrClass, pErrNum)
#define ARG(cond) if (!(cond)) FAIL(ERR_INVALID_PARAMETER)
#define SESSION(s) if (!enter(s)) FAIL(ERR_SERVER_NOT_CREATED)
#define PROC(p) ARG((p) >= 1 && (p) <= cfg::NUM_PROCESSES)

inline SHORT fail(INT* c, INT* n, int e) { *c = DLL_INTERFACE_ERR_CLASS; *n = e; return 0; }
inline SHORT ok(INT* c, INT* n) { *c = 0; *n = 0; return 1; }

// ****************************************
// sessions
// ****************************************
struct Session { bool open = true; std::string name; SHORT process = 1; int level = 6; bool server = false; };
inline std::vector<Session> sessions;   // session number = index + 1
inline Session* session_of(SHORT s) {
    return s >= 1 && s <= (int)sessions.size() && sessions[s - 1].open ? &sessions[s - 1] : nullptr;
}
bool enter(SHORT s);                    // session check, then catch up the running programs

inline const auto load_time = std::chrono::steady_clock::now();
inline double now_ms() {
    return std::chrono::duration<double, std::milli>(std::chrono::steady_clock::now() - load_time).count();
}

// copies text zero-terminated, cut to size bytes
inline void put_text(uint8_t* dst, int size, const std::string& s) {
    if (size <= 0) return;
    int n = (int)s.size() < size - 1 ? (int)s.size() : size - 1;
    memcpy(dst, s.data(), n);
    memset(dst + n, 0, size - n);
}

// controller clock: host time plus the offset SetDateTime_C sets
inline long long clock_offset = 0;
inline struct tm controller_time() {
    time_t t = time(nullptr) + clock_offset;
    struct tm out;
    localtime_r(&t, &out);
    return out;
}

// ****************************************
// variables (per code and process 0..2), kept apart by kind
// ****************************************
enum VarKind { VAR_NONE, VAR_WORD, VAR_DOUBLE, VAR_TEXT };
VarKind var_kind(int code);
inline std::map<int, std::vector<int16_t>> word_vars;   // key code * 4 + process
inline std::map<int, std::vector<double>> double_vars;
inline std::map<int, std::vector<uint8_t>> text_vars;
// Count elements from Index of a code's memory, or nullptr when they fall outside it
template <class T> T* var_slot(std::map<int, std::vector<T>>& vars, int code, int process, int index, int count, int size) {
    if (process < 0 || process > cfg::NUM_PROCESSES || index < 0 || count < 0 || index + count > size) return nullptr;
    std::vector<T>& v = vars[code * 4 + process];
    if (v.empty()) v.resize(size);
    return v.data() + index;
}
// current value of a word or double variable, for monitoring; false when there is none
bool var_value(int code, int process, int index, double* value);

// ****************************************
// messages: everything that records one goes through record() or warn()
// ****************************************
enum MsgKind { KIND_EMERG, KIND_ERROR, KIND_LOG, KIND_ANOMALY };     // ResetHistory_C FileType - 1
struct Record {
    int boot = 0; struct tm time = {}; int seq = 0; int code = 0; int process = 0; int info = 0;
    std::string text, block, program;
};
inline std::vector<Record> history[4];
inline int boot_id = 1;
inline Record current_error[cfg::NUM_PROCESSES + 1], current_emerg[cfg::NUM_PROCESSES + 1], current_anomaly;
inline bool anomaly_unread = false;
inline std::string last_warning;
struct LogLine { int16_t color; std::string text; };
inline std::vector<LogLine> log_lines;
Record& record(MsgKind kind, int process, int code, const std::string& text, int info = 0);
void warn(const std::string& text);

// ****************************************
// tables II (records from 1), read by the NC status for origins and tool names
// ****************************************
struct ORIGIN_TABLE_II { double AxisVal[64]; uint16_t ExternType, ExternInd; int16_t Descr[33]; };
struct TOOL_TABLE_II {
    uint8_t ToolName[33]; uint16_t Status, LifeType; double MaxLife, RemLife; uint16_t OffsNum, ExternType, ExternInd;
    double Duser[10]; int16_t Suser[10]; int16_t Descr[33];
};
struct OFFSET_VAL_II { double ValOrig, MaxChangeVal, ActChangeVal; };
struct OFFSET_TABLE_II {
    OFFSET_VAL_II LenVal[5], DiaVal[2]; uint16_t Orient, ExternType, ExternInd; double Duser[10]; int16_t Suser[10]; int16_t Descr[33];
};
struct USER_TABLE_II { double UserVal[4]; };
static_assert(sizeof(ORIGIN_TABLE_II) == 584 && sizeof(TOOL_TABLE_II) == 232, "tables II as in Cndex.vb");
static_assert(sizeof(OFFSET_TABLE_II) == 344 && sizeof(USER_TABLE_II) == 32, "tables II as in Cndex.vb");
inline std::vector<ORIGIN_TABLE_II> origin_table2(cfg::ORIGIN2_RECS);
inline std::vector<TOOL_TABLE_II> tool_table2(cfg::TOOL2_RECS);
inline std::vector<OFFSET_TABLE_II> offset_table2(cfg::OFFSET2_RECS);
inline std::vector<USER_TABLE_II> user_table2(cfg::USER2_RECS);

// ****************************************
// processes, axes and the block interpreter
// ****************************************
enum { MDI = 1, AUTO = 2, SEMI = 3, MANJOG = 4, INCJOG = 5, PROFILE = 6, HOME = 7 };
enum { IDLE = 1, CYCLE = 2, HOLDA = 3, ERRO = 6, EMERG = 9 };
const double BLOCK_MS = 10.0;                       // wall time of one block in AUTO
struct ProcState {
    int mode = AUTO, status = IDLE, substatus = 0;
    std::string mdi;
    std::string prog_name, prog_file;               // active program: name, host file, its lines, the next block
    std::vector<std::string> lines;
    int cur = 0;
    double next_due = 0, held_left = 0;
    std::string msg;                                // the last (message) of the program
    int markers_passed = 0, marker_line = 0, since_marker = 0;
    std::string marker_name;
    int origin = 0, hoff = 0;
    double ptool = 0, atool = 0, speed = 0, feed = 0;
    std::vector<int16_t> gcodes, mcodes;
    int16_t feed_ov = 100, rapid_ov = 100, speed_ov = 100, man_ov = 100;
    double jog_incr = 0;
    uint8_t jog_dir = 0, ax_sel = 0, rcm = 0, uas = 0;
};
inline ProcState procs[cfg::NUM_PROCESSES + 1];
inline double axis_pos[cfg::NUM_AXES];              // programmed (part) coordinates by axis id - 1
inline bool shut_down = false;                      // BootShutDown_C until the next reboot
int axis_index(int process, char name);             // -1 when the process has no such axis
double total_offset(int process, int axis);         // the active origin's value for the axis
struct Word { char letter; double value; };
struct Block { std::vector<Word> words; std::string msg, marker; bool has_msg = false; };
// parses one block; on a faulty word gives false and the word in err
bool parse_block(int process, const std::string& line, Block& b, std::string& err);
bool exec_block(int process, const std::string& line, int line_no);
void load_program(int process, const std::string& name, const std::string& text);
void run_due(int process);

// ****************************************
// drives and files
// ****************************************
std::string u8(const char16_t* text);                       // UTF-16 from an LPWStr to UTF-8
void put_wtext(char16_t* dst, int size, const std::string& text);
const char* const HIDDEN_DRIVES[4] = {"PROGRAM", "USER", "SYSTEM", "OEM"};  // logical dirs 0..3
std::string hidden_folder(int dir);                         // made under the controller's folder on first use
// host path of DRIVE:\dir\file for a security level; false for an unknown drive or one above the level
bool resolve_path(int level, const std::string& path, std::string& host);
enum FileOp { OP_MD, OP_RD, OP_DEL, OP_COPY, OP_REN };
// one file operation on host paths, shared by the LogFS calls and the boot shell; false when refused
bool file_op(FileOp op, const std::string& from, const std::string& to = "", bool fail_if_exists = false);

// ****************************************
// part-program name table
// ****************************************
struct PPName { std::string name, ext; int dir; std::string physical; };
inline std::vector<PPName> pp_names;
