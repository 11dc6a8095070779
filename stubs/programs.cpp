// Stand-in for CndexLink.dll and the CNC controller behind it (not the maker's library): the
// part-program name table, program selection and walking, markers, DNC and technology tables.
#include "cndexlink.h"
#include <fstream>
#include <sstream>
#include <tuple>

static bool read_file(const std::string& host, std::string& text) {
    std::ifstream in(host, std::ios::binary);
    std::ostringstream out;
    out << in.rdbuf();
    text = out.str();
    return (bool)in;
}

static PPName* find_name(const std::string& name, const std::string& ext, int dir) {
    for (PPName& e : pp_names)
        if (e.name == name && (ext.empty() || e.ext == ext) && (dir < 0 || e.dir == dir)) return &e;
    return nullptr;
}

static std::string pp_file(const PPName& e) {
    return hidden_folder(e.dir) + "/" + e.physical;
}

CNDEX_API SHORT PPInsertName_C(SHORT UserSession, const char* LogicalName, const char* LogicalExt, SHORT LogicalDir, const char* PhysicalName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(LogicalDir >= 0 && LogicalDir <= 3 && *LogicalName && strlen(LogicalName) <= 50 && strlen(LogicalExt) <= 5);
    ARG(*PhysicalName && strlen(PhysicalName) <= 10 && !find_name(LogicalName, LogicalExt, LogicalDir));
    pp_names.push_back({LogicalName, LogicalExt, LogicalDir, PhysicalName});
    OK();
}

// an empty extension deletes every extension of the name
CNDEX_API SHORT PPDeleteName_C(SHORT UserSession, const char* LogicalName, const char* LogicalExt, SHORT LogicalDir, SHORT* NumberOfNamesDeleted, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(LogicalDir >= 0 && LogicalDir <= 3 && find_name(LogicalName, LogicalExt, LogicalDir));
    SHORT deleted = 0;
    while (PPName* e = find_name(LogicalName, LogicalExt, LogicalDir)) {
        pp_names.erase(pp_names.begin() + (e - pp_names.data()));
        deleted++;
    }
    *NumberOfNamesDeleted = deleted;
    OK();
}

CNDEX_API SHORT PPGetLogicalName_C(SHORT UserSession, const char* PhysicalName, uint8_t* LogicalName, uint8_t* LogicalExt, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    for (const PPName& e : pp_names)
        if (e.physical == PhysicalName) {
            put_text(LogicalName, 51, e.name);
            put_text(LogicalExt, 6, e.ext);
            OK();
        }
    FAIL(ERR_INVALID_PARAMETER);
}

CNDEX_API SHORT PPGetPhysicalName_C(SHORT UserSession, const char* LogicalName, const char* LogicalExt, SHORT LogicalDir, uint8_t* PhysicalName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PPName* e = find_name(LogicalName, LogicalExt, LogicalDir);
    ARG(LogicalDir >= 0 && LogicalDir <= 3 && e);
    put_text(PhysicalName, 11, e->physical);
    OK();
}

CNDEX_API SHORT PPGetLogicalDir_C(SHORT UserSession, const char* LogicalName, const char* LogicalExt, SHORT* LogicalDir, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PPName* e = find_name(LogicalName, LogicalExt, -1);
    ARG(e);
    *LogicalDir = (SHORT)e->dir;
    OK();
}

// reloads the program's text in the processes where it is active
CNDEX_API SHORT PPUpdate_C(SHORT UserSession, const char* LogicalName, const char* LogicalExt, SHORT LogicalDir, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PPName* e = find_name(LogicalName, LogicalExt, LogicalDir);
    ARG(LogicalDir >= 0 && LogicalDir <= 3 && e);
    std::string text;
    ARG(read_file(pp_file(*e), text));
    for (int p = 1; p <= cfg::NUM_PROCESSES; p++)
        if (procs[p].prog_file == pp_file(*e)) {
            int cur = procs[p].cur;
            load_program(p, procs[p].prog_name, text);
            procs[p].prog_file = pp_file(*e);
            procs[p].cur = std::min(cur, (int)procs[p].lines.size());
        }
    OK();
}

static SHORT select_file(int process, const std::string& name, const std::string& host, INT* pErrClass, INT* pErrNum) {
    std::string text;
    ARG(read_file(host, text));
    load_program(process, name, text);
    procs[process].prog_file = host;
    OK();
}

// a logical name, with or without .EXT
CNDEX_API SHORT SelectPartProgram_C(SHORT UserSession, SHORT Process, const char* pPPName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    std::string name = pPPName, ext;
    if (name.find('.') != std::string::npos) {
        ext = name.substr(name.rfind('.') + 1);
        name = name.substr(0, name.rfind('.'));
    }
    PPName* e = find_name(name, ext, -1);
    ARG(e);
    return select_file(Process, e->name + (e->ext.empty() ? "" : "." + e->ext), pp_file(*e), pErrClass, pErrNum);
}

CNDEX_API SHORT SelectPartProgramFromDrive_C(SHORT UserSession, SHORT Process, const char* pPPName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    std::string host;
    ARG(resolve_path(session_of(UserSession)->level, pPPName, host));
    return select_file(Process, pPPName, host, pErrClass, pErrNum);
}

// checks a drive path's program block by block; Mode 1 also selects it
CNDEX_API SHORT ManagePartProgram_C(SHORT UserSession, SHORT Process, SHORT Mode, const char* PPPath, uint8_t* ErrString, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    std::string host, text, line, err;
    ARG((Mode == 0 || Mode == 1) && resolve_path(session_of(UserSession)->level, PPPath, host) && read_file(host, text));
    std::istringstream in(text);
    while (std::getline(in, line)) {
        Block b;
        if (!line.empty() && line.back() == '\r') line.pop_back();
        if (!parse_block(Process, line, b, err)) {
            put_text(ErrString, 185, line);
            FAIL(ERR_INVALID_PARAMETER);
        }
    }
    if (Mode == 0) OK();
    return select_file(Process, PPPath, host, pErrClass, pErrNum);
}

CNDEX_API SHORT GetActivePartProgram_C(SHORT UserSession, SHORT Process, SHORT* pLevel, uint8_t* pMain, uint8_t* pSub, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    *pLevel = 0;
    put_text(pMain, 257, procs[Process].prog_name);
    put_text(pSub, 257, "");
    OK();
}

// eight lines from the current one
CNDEX_API SHORT GetPartProgramLines_C(SHORT UserSession, SHORT Process, uint8_t* l1, uint8_t* l2, uint8_t* l3, uint8_t* l4, uint8_t* l5, uint8_t* l6, uint8_t* l7, uint8_t* l8, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    uint8_t* out[8] = {l1, l2, l3, l4, l5, l6, l7, l8};
    const ProcState& pr = procs[Process];
    for (int i = 0; i < 8; i++) put_text(out[i], 131, pr.cur + i < (int)pr.lines.size() ? pr.lines[pr.cur + i] : "");
    OK();
}

struct GETBLKNUMDATA { uint16_t ppActNum; uint32_t MainActBlk, Sbr1ActBlk, Sbr2ActBlk, Sbr3ActBlk, Sbr4ActBlk; };
static_assert(sizeof(GETBLKNUMDATA) == 24, "GETBLKNUMDATA is 24 bytes");

// MainActBlk is the line of the next block to run, from 1
CNDEX_API SHORT GetBlkNum_C8(SHORT UserSession, SHORT Process, GETBLKNUMDATA* lpGetBlkNum, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    GETBLKNUMDATA d = {};
    d.ppActNum = procs[Process].prog_name.empty() ? 0 : 1;
    d.MainActBlk = procs[Process].cur + 1;
    *lpGetBlkNum = d;
    OK();
}

// Direction 0 forward, 1 back, without running the blocks
CNDEX_API SHORT SkipPProgBlock_C(SHORT UserSession, SHORT Process, INT NumOfBlocks, SHORT Direction, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    int cur = procs[Process].cur + (Direction == 1 ? -NumOfBlocks : NumOfBlocks);
    ARG((Direction == 0 || Direction == 1) && NumOfBlocks >= 0 && cur >= 0 && cur <= (int)procs[Process].lines.size());
    procs[Process].cur = cur;
    OK();
}

// block search: the next block to run becomes line BlockNum
CNDEX_API SHORT Ese_C(SHORT UserSession, SHORT Process, INT BlockNum, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(BlockNum >= 1 && BlockNum <= (int)procs[Process].lines.size());
    procs[Process].cur = BlockNum - 1;
    OK();
}

CNDEX_API SHORT ReadPartProgramMsg_C(SHORT UserSession, SHORT Process, uint8_t* pPartProgramMsg, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    put_text(pPartProgramMsg, 131, procs[Process].msg);
    OK();
}

struct MARKER_INFO { int16_t Number; int32_t Linenum[5], NumBlks[5]; uint8_t MarkerName[40]; uint8_t PPname[660]; };
static_assert(sizeof(MARKER_INFO) == 744, "MARKER_INFO is 744 bytes");

// Request 0: the last marker passed; n: the n-th marker of the program
CNDEX_API SHORT GetMarkerInfo_C(SHORT UserSession, SHORT Process, uint8_t Request, MARKER_INFO* MarkerInfo, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    const ProcState& pr = procs[Process];
    std::string name = pr.marker_name, err;
    int line = pr.marker_line, since = pr.since_marker;
    bool found = Request == 0;
    for (int i = 0, seen = 0; !found && i < (int)pr.lines.size(); i++) {
        Block b;
        if (parse_block(Process, pr.lines[i], b, err) && !b.marker.empty() && ++seen == Request) {
            name = b.marker;
            line = i + 1;
            since = pr.cur >= line ? pr.cur - line : 0;
            found = true;
        }
    }
    ARG(found);
    MARKER_INFO m = {};
    m.Number = (int16_t)pr.markers_passed;
    m.Linenum[0] = line;
    m.NumBlks[0] = since;
    put_text(m.MarkerName, 40, name);
    put_text(m.PPname, 132, pr.prog_name);
    *MarkerInfo = m;
    OK();
}

// ****************************************
// DNC: a transfer under a name that becomes the active program
// ****************************************
struct Dnc { bool open = false; std::string name, text; };
static Dnc dnc[cfg::NUM_PROCESSES + 1];

CNDEX_API SHORT DncInit_C(SHORT UserSession, SHORT Process, const char* pPathName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    dnc[Process] = {true, pPathName, ""};
    OK();
}

CNDEX_API SHORT DncData_C(SHORT UserSession, SHORT Process, const char* pData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(dnc[Process].open);
    dnc[Process].text += pData;
    OK();
}

CNDEX_API SHORT DncEof_C(SHORT UserSession, SHORT Process, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG(dnc[Process].open);
    load_program(Process, dnc[Process].name, dnc[Process].text);
    procs[Process].prog_file.clear();
    dnc[Process] = Dnc();
    OK();
}

CNDEX_API SHORT DncStop_C(SHORT UserSession, SHORT Process, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    dnc[Process] = Dnc();
    OK();
}

// ****************************************
// technology tables: one per process, owned by a part-program path; sheets, lines, columns from 1
// ****************************************
struct Tech { std::string owner; std::map<std::tuple<int, int, int>, double> values; int sheets = 0, lines = 0, columns = 0; };
static Tech tech[cfg::NUM_PROCESSES + 1];

// WriteMode 1 writes NumVar values from (Sheet, Line, Column), 0 reads them back
CNDEX_API SHORT LoadPTech_C(SHORT UserSession, SHORT Process, const char* PPPathName, SHORT WriteMode, SHORT Sheet, SHORT Line, SHORT Column, SHORT NumVar, double* pData, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    ARG((WriteMode == 0 || WriteMode == 1) && Sheet >= 1 && Line >= 1 && Column >= 1 && NumVar >= 0);
    Tech& t = tech[Process];
    if (t.owner != PPPathName) t = {PPPathName};
    if (WriteMode == 0) {
        ARG(Sheet <= t.sheets && Line <= t.lines && Column + NumVar - 1 <= t.columns);
        for (int i = 0; i < NumVar; i++) pData[i] = t.values[std::make_tuple(Sheet, Line, Column + i)];
        OK();
    }
    for (int i = 0; i < NumVar; i++) t.values[std::make_tuple(Sheet, Line, Column + i)] = pData[i];
    t.sheets = std::max<int>(t.sheets, Sheet);
    t.lines = std::max<int>(t.lines, Line);
    t.columns = std::max<int>(t.columns, Column + NumVar - 1);
    OK();
}

CNDEX_API SHORT GetPTechSizes_C(SHORT UserSession, SHORT Process, INT* Ind1, INT* Ind2, INT* Ind3, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    PROC(Process);
    *Ind1 = tech[Process].sheets;
    *Ind2 = tech[Process].lines;
    *Ind3 = tech[Process].columns;
    OK();
}
