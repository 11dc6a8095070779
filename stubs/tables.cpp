// Stand-in for CndexLink.dll and the CNC controller behind it (not the maker's library): the axis,
// tool, offset and user tables with their semaphores and searches, the tables II, and the backup of
// the retained memory.
#include "cndexlink.h"
#include <fstream>
#include <sstream>

enum { AXIS_TABLE_ID = 1, TOOL_TABLE_ID = 2, OFFSET_TABLE_ID = 3, USER_TABLE_ID = 4 };
// a record's scalar fields in declaration order, S for Short and D for Double (arrays are not fields)
static const char* const FIELDS[5] = {"", "SSDDDDDDDDDDDDDDDD", "DSSSSSDDDDDDS", "DDDDDDDDS", "DDDD"};
static const int RECORD_SIZE[5] = {0, 144, 80, 72, 32};
static const int RECORDS[5] = {0, cfg::NUM_AXES, cfg::TOOL_RECS, cfg::OFFSET_RECS, cfg::USER_RECS};
static std::vector<uint8_t> tables[5];
static SHORT sem_owner[5], lock_owner2[5];   // session holding a table's semaphore / table II lock

static uint8_t* record_at(int table, int record) {
    if (table < 1 || table > 4 || record < 1 || record > RECORDS[table]) return nullptr;
    if (tables[table].empty()) {
        tables[table].resize(RECORDS[table] * RECORD_SIZE[table]);
        for (int a = 0; table == AXIS_TABLE_ID && a < cfg::NUM_AXES; a++) {
            int16_t owner_name[2] = {cfg::AXES[a].process, cfg::AXES[a].name};
            memcpy(&tables[table][a * RECORD_SIZE[table]], owner_name, 4);
        }
    }
    return &tables[table][(record - 1) * RECORD_SIZE[table]];
}

// the field's place in its record, naturally aligned, or nullptr when it is not of that type
static uint8_t* field_at(int table, int record, int field, char type) {
    uint8_t* rec = record_at(table, record);
    if (!rec || field < 1 || field > (int)strlen(FIELDS[table]) || FIELDS[table][field - 1] != type) return nullptr;
    int offset = 0;
    for (int f = 0; f < field; f++) {
        int size = FIELDS[table][f] == 'D' ? 8 : 2;
        offset = (offset + size - 1) / size * size + (f < field - 1 ? size : 0);
    }
    return rec + offset;
}

// another session's semaphore refuses writes
static bool writable(int table, SHORT session) {
    return sem_owner[table] == 0 || sem_owner[table] == session;
}

static SHORT get_record(SHORT UserSession, int table, SHORT RecordNum, void* out, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    uint8_t* rec = record_at(table, RecordNum);
    ARG(rec);
    memcpy(out, rec, RECORD_SIZE[table]);
    OK();
}

static SHORT set_record(SHORT UserSession, int table, SHORT RecordNum, const void* in, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    uint8_t* rec = record_at(table, RecordNum);
    ARG(rec && writable(table, UserSession));
    memcpy(rec, in, RECORD_SIZE[table]);
    OK();
}

CNDEX_API SHORT GetAxisTabRecord_C8(SHORT UserSession, SHORT RecordNum, void* pRecordBuff, INT* pErrClass, INT* pErrNum) {
    return get_record(UserSession, AXIS_TABLE_ID, RecordNum, pRecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT GetToolTabRecord_C8(SHORT UserSession, SHORT RecordNum, void* pRecordBuff, INT* pErrClass, INT* pErrNum) {
    return get_record(UserSession, TOOL_TABLE_ID, RecordNum, pRecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT GetOffsetTabRecord_C8(SHORT UserSession, SHORT RecordNum, void* pRecordBuff, INT* pErrClass, INT* pErrNum) {
    return get_record(UserSession, OFFSET_TABLE_ID, RecordNum, pRecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT GetUserTabRecord_C8(SHORT UserSession, SHORT RecordNum, void* pRecordBuff, INT* pErrClass, INT* pErrNum) {
    return get_record(UserSession, USER_TABLE_ID, RecordNum, pRecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT SetAxisTabRecord_C8(SHORT UserSession, SHORT RecordNum, const void* pRecordBuff, INT* pErrClass, INT* pErrNum) {
    return set_record(UserSession, AXIS_TABLE_ID, RecordNum, pRecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT SetToolTabRecord_C8(SHORT UserSession, SHORT RecordNum, const void* pRecordBuff, INT* pErrClass, INT* pErrNum) {
    return set_record(UserSession, TOOL_TABLE_ID, RecordNum, pRecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT SetOffsetTabRecord_C8(SHORT UserSession, SHORT RecordNum, const void* pRecordBuff, INT* pErrClass, INT* pErrNum) {
    return set_record(UserSession, OFFSET_TABLE_ID, RecordNum, pRecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT SetUserTabRecord_C8(SHORT UserSession, SHORT RecordNum, const void* pRecordBuff, INT* pErrClass, INT* pErrNum) {
    return set_record(UserSession, USER_TABLE_ID, RecordNum, pRecordBuff, pErrClass, pErrNum);
}

CNDEX_API SHORT GetTabFieldDouble_C(SHORT UserSession, SHORT TableNum, SHORT RecordNum, SHORT FieldNum, double* pValue, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    uint8_t* f = field_at(TableNum, RecordNum, FieldNum, 'D');
    ARG(f);
    memcpy(pValue, f, 8);
    OK();
}

CNDEX_API SHORT GetTabFieldShort_C(SHORT UserSession, SHORT TableNum, SHORT RecordNum, SHORT FieldNum, SHORT* pValue, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    uint8_t* f = field_at(TableNum, RecordNum, FieldNum, 'S');
    ARG(f);
    memcpy(pValue, f, 2);
    OK();
}

CNDEX_API SHORT SetTabFieldDouble_C(SHORT UserSession, SHORT TableNum, SHORT RecordNum, SHORT FieldNum, double Value, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    uint8_t* f = field_at(TableNum, RecordNum, FieldNum, 'D');
    ARG(f && writable(TableNum, UserSession));
    memcpy(f, &Value, 8);
    OK();
}

CNDEX_API SHORT SetTabFieldShort_C(SHORT UserSession, SHORT TableNum, SHORT RecordNum, SHORT FieldNum, SHORT Value, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    uint8_t* f = field_at(TableNum, RecordNum, FieldNum, 'S');
    ARG(f && writable(TableNum, UserSession));
    memcpy(f, &Value, 2);
    OK();
}

// SemStatus 1 takes the table's semaphore, 0 frees it
CNDEX_API SHORT SetTabSem_C(SHORT UserSession, SHORT TableNumv, SHORT SemStatus, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(TableNumv >= 1 && TableNumv <= 4 && (SemStatus == 0 || SemStatus == 1) && writable(TableNumv, UserSession));
    sem_owner[TableNumv] = SemStatus ? UserSession : 0;
    OK();
}

// bit TableNum - 1 for each table whose semaphore is taken
CNDEX_API SHORT TabSemInfo_C(SHORT UserSession, SHORT* pSemStatus, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    *pSemStatus = 0;
    for (int t = 1; t <= 4; t++) if (sem_owner[t]) *pSemStatus |= (SHORT)(1 << (t - 1));
    OK();
}

// the first record in StartIndex..StopIndex whose field matches, or -1
template <class T, class Match> static SHORT search(SHORT TabNum, SHORT FieldNum, SHORT StartIndex, SHORT StopIndex, char type, Match match, SHORT* pMatchIndex, INT* pErrClass, INT* pErrNum) {
    ARG(StartIndex <= StopIndex && field_at(TabNum, StartIndex, FieldNum, type) && field_at(TabNum, StopIndex, FieldNum, type));
    *pMatchIndex = -1;
    for (int r = StopIndex; r >= StartIndex; r--) {
        T v;
        memcpy(&v, field_at(TabNum, r, FieldNum, type), sizeof v);
        if (match(v)) *pMatchIndex = (SHORT)r;
    }
    OK();
}

CNDEX_API SHORT TabSearchDouble_C(SHORT UserSession, SHORT TabNum, SHORT FieldNum, SHORT StartIndex, SHORT StopIndex, double Value, SHORT* pMatchIndex, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return search<double>(TabNum, FieldNum, StartIndex, StopIndex, 'D', [&](double v) { return v == Value; }, pMatchIndex, pErrClass, pErrNum);
}

CNDEX_API SHORT TabSearchShort_C(SHORT UserSession, SHORT TabNum, SHORT FieldNum, SHORT StartIndex, SHORT StopIndex, SHORT Value, SHORT Mask, SHORT* pMatchIndex, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return search<int16_t>(TabNum, FieldNum, StartIndex, StopIndex, 'S', [&](int16_t v) { return (v & Mask) == (Value & Mask); }, pMatchIndex, pErrClass, pErrNum);
}

// ****************************************
// tables II: ORIGIN 1, TOOL 2, OFFSET 3, USER 4
// ****************************************
static bool unlocked2(int table, SHORT session) {
    return lock_owner2[table] == 0 || lock_owner2[table] == session;
}

template <class T> static SHORT get_record2(SHORT UserSession, std::vector<T>& table, INT RecordNum, T* out, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(RecordNum >= 1 && RecordNum <= (int)table.size());
    *out = table[RecordNum - 1];
    OK();
}

template <class T> static SHORT set_record2(SHORT UserSession, int id, std::vector<T>& table, INT RecordNum, const T* in, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(RecordNum >= 1 && RecordNum <= (int)table.size() && unlocked2(id, UserSession));
    table[RecordNum - 1] = *in;
    OK();
}

CNDEX_API SHORT GetOriginTabRecordII_C8(SHORT UserSession, INT RecordNum, ORIGIN_TABLE_II* RecordBuff, INT* pErrClass, INT* pErrNum) {
    return get_record2(UserSession, origin_table2, RecordNum, RecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT GetToolTabRecordII_C8(SHORT UserSession, INT RecordNum, TOOL_TABLE_II* RecordBuff, INT* pErrClass, INT* pErrNum) {
    return get_record2(UserSession, tool_table2, RecordNum, RecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT GetOffsetTabRecordII_C8(SHORT UserSession, INT RecordNum, OFFSET_TABLE_II* RecordBuff, INT* pErrClass, INT* pErrNum) {
    return get_record2(UserSession, offset_table2, RecordNum, RecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT GetUserTabRecordII_C8(SHORT UserSession, INT RecordNum, USER_TABLE_II* RecordBuff, INT* pErrClass, INT* pErrNum) {
    return get_record2(UserSession, user_table2, RecordNum, RecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT SetOriginTabRecordII_C8(SHORT UserSession, INT RecordNum, const ORIGIN_TABLE_II* RecordBuff, INT* pErrClass, INT* pErrNum) {
    return set_record2(UserSession, 1, origin_table2, RecordNum, RecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT SetToolTabRecordII_C8(SHORT UserSession, INT RecordNum, const TOOL_TABLE_II* RecordBuff, INT* pErrClass, INT* pErrNum) {
    return set_record2(UserSession, 2, tool_table2, RecordNum, RecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT SetOffsetTabRecordII_C8(SHORT UserSession, INT RecordNum, const OFFSET_TABLE_II* RecordBuff, INT* pErrClass, INT* pErrNum) {
    return set_record2(UserSession, 3, offset_table2, RecordNum, RecordBuff, pErrClass, pErrNum);
}
CNDEX_API SHORT SetUserTabRecordII_C8(SHORT UserSession, INT RecordNum, const USER_TABLE_II* RecordBuff, INT* pErrClass, INT* pErrNum) {
    return set_record2(UserSession, 4, user_table2, RecordNum, RecordBuff, pErrClass, pErrNum);
}

CNDEX_API SHORT LockTableII_C(SHORT UserSession, SHORT TableNum, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(TableNum >= 1 && TableNum <= 4 && unlocked2(TableNum, UserSession));
    lock_owner2[TableNum] = UserSession;
    OK();
}

CNDEX_API SHORT UnLockTableII_C(SHORT UserSession, SHORT TableNum, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(TableNum >= 1 && TableNum <= 4 && unlocked2(TableNum, UserSession));
    lock_owner2[TableNum] = 0;
    OK();
}

template <class T> static void zero(std::vector<T>& table) {
    table.assign(table.size(), T());
}

CNDEX_API SHORT ResetSingleTableII_C(SHORT UserSession, SHORT TableNum, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG(TableNum >= 1 && TableNum <= 4 && unlocked2(TableNum, UserSession));
    if (TableNum == 1) zero(origin_table2);
    if (TableNum == 2) zero(tool_table2);
    if (TableNum == 3) zero(offset_table2);
    if (TableNum == 4) zero(user_table2);
    OK();
}

// ****************************************
// backup of variables, tables and the part-program name table
// ****************************************
static const char BACKUP_MAGIC[] = "CNDEX-STANDIN-BACKUP-1";

struct Writer {
    std::string s;
    template <class T> void raw(const T* p, size_t n) { s.append((const char*)p, n * sizeof(T)); }
    void num(uint64_t v) { raw(&v, 1); }
    void str(const std::string& t) { num(t.size()); raw(t.data(), t.size()); }
    template <class T> void vec(const std::vector<T>& v) { num(v.size()); raw(v.data(), v.size()); }
    template <class T> void vars(const std::map<int, std::vector<T>>& m) {
        num(m.size());
        for (const auto& kv : m) { num(kv.first); vec(kv.second); }
    }
};

struct Reader {
    std::string s;
    size_t pos = 0;
    bool good = true;
    template <class T> void raw(T* p, size_t n) {
        good = good && n <= s.size() && pos + n * sizeof(T) <= s.size();
        if (good) memcpy((void*)p, s.data() + pos, n * sizeof(T)), pos += n * sizeof(T);
    }
    uint64_t num() { uint64_t v = 0; raw(&v, 1); return v; }
    std::string str() { std::string t(std::min<uint64_t>(num(), s.size()), '\0'); raw(&t[0], t.size()); return t; }
    template <class T> void vec(std::vector<T>& v) { v.resize(std::min<uint64_t>(num(), s.size())); raw(v.data(), v.size()); }
    template <class T> void vars(std::map<int, std::vector<T>>& m) {
        for (uint64_t n = num(); good && n > 0; n--) { int key = (int)num(); vec(m[key]); }
    }
};

CNDEX_API SHORT SaveBackupMemory_C(SHORT UserSession, const char16_t* FileName, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    Writer w;
    w.str(BACKUP_MAGIC);
    w.vars(word_vars);
    w.vars(double_vars);
    w.vars(text_vars);
    for (int t = 1; t <= 4; t++) record_at(t, 1), w.vec(tables[t]);
    w.vec(origin_table2);
    w.vec(tool_table2);
    w.vec(offset_table2);
    w.vec(user_table2);
    w.num(pp_names.size());
    for (const PPName& e : pp_names) { w.str(e.name); w.str(e.ext); w.num(e.dir); w.str(e.physical); }
    std::ofstream out(u8(FileName), std::ios::binary);
    out << w.s;
    ARG(out.good());
    OK();
}

// RestoreMask: bit 0 variables, bit 1 tables, bit 2 part-program names
CNDEX_API SHORT RestoreBackupMemory_C(SHORT UserSession, const char16_t* FileName, INT RestoreMask, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    std::ifstream in(u8(FileName), std::ios::binary);
    std::ostringstream text;
    text << in.rdbuf();
    Reader r;
    r.s = text.str();
    ARG(in && r.str() == BACKUP_MAGIC);
    std::map<int, std::vector<int16_t>> words;
    std::map<int, std::vector<double>> doubles;
    std::map<int, std::vector<uint8_t>> texts;
    r.vars(words);
    r.vars(doubles);
    r.vars(texts);
    std::vector<uint8_t> classic[5];
    for (int t = 1; t <= 4; t++) r.vec(classic[t]);
    std::vector<ORIGIN_TABLE_II> origins;
    std::vector<TOOL_TABLE_II> tools;
    std::vector<OFFSET_TABLE_II> offsets;
    std::vector<USER_TABLE_II> users;
    r.vec(origins);
    r.vec(tools);
    r.vec(offsets);
    r.vec(users);
    std::vector<PPName> names;
    for (uint64_t n = r.num(); r.good && n > 0; n--) {
        PPName e;
        e.name = r.str(); e.ext = r.str(); e.dir = (int)r.num(); e.physical = r.str();
        names.push_back(e);
    }
    ARG(r.good && r.pos == r.s.size());
    if (RestoreMask & 1) { word_vars = words; double_vars = doubles; text_vars = texts; }
    if (RestoreMask & 2) {
        for (int t = 1; t <= 4; t++) tables[t] = classic[t];
        origin_table2 = origins; tool_table2 = tools; offset_table2 = offsets; user_table2 = users;
    }
    if (RestoreMask & 4) pp_names = names;
    OK();
}
