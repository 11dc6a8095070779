// Stand-in for CndexLink.dll and the CNC controller behind it (not the maker's library): word,
// double and text variables, PLC memory areas and the I/O remap lists.
#include "cndexlink.h"

enum { I_CODE = 0, O_CODE = 1 };

VarKind var_kind(int code) {
    switch (code) {
    case 0: case 1: case 20: case 21: case 22: case 62: case 63: case 100: case 103:
        return VAR_WORD;
    case 40: case 41: case 42: case 43: case 44: case 45: case 46: case 47: case 48: case 101: case 104:
        return VAR_DOUBLE;
    case 50: case 102:
        return VAR_TEXT;
    }
    return VAR_NONE;
}

bool var_value(int code, int process, int index, double* value) {
    if (var_kind(code) == VAR_WORD) {
        int16_t* w = var_slot(word_vars, code, process, index, 1, cfg::VAR_SIZE);
        if (w) *value = *w;
        return w != nullptr;
    }
    double* d = var_kind(code) == VAR_DOUBLE ? var_slot(double_vars, code, process, index, 1, cfg::VAR_SIZE) : nullptr;
    if (d) *value = *d;
    return d != nullptr;
}

// copies NumVar word or double variables from Index to the caller (write false) or from it (write true)
template <class T> static SHORT copy_vars(std::map<int, std::vector<T>>& vars, VarKind kind, SHORT Code, SHORT Process, SHORT Index, SHORT NumVar, T* caller, bool write, INT* pErrClass, INT* pErrNum) {
    T* v = var_kind(Code) == kind ? var_slot(vars, Code, Process, Index, NumVar, cfg::VAR_SIZE) : nullptr;
    ARG(v);
    memcpy(write ? v : caller, write ? caller : v, NumVar * sizeof(T));
    OK();
}

CNDEX_API SHORT ReadVarWord_C(SHORT UserSession, SHORT Code, SHORT Process, SHORT Index, SHORT NumVar, int16_t* pValue, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return copy_vars(word_vars, VAR_WORD, Code, Process, Index, NumVar, pValue, false, pErrClass, pErrNum);
}

CNDEX_API SHORT WriteVarWord_C(SHORT UserSession, SHORT Code, SHORT Process, SHORT Index, SHORT NumVar, int16_t* pValue, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return copy_vars(word_vars, VAR_WORD, Code, Process, Index, NumVar, pValue, true, pErrClass, pErrNum);
}

CNDEX_API SHORT WriteVarWordBit_C(SHORT UserSession, SHORT Code, SHORT Process, SHORT Index, SHORT BitIndex, SHORT BitValue, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    int16_t* v = var_kind(Code) == VAR_WORD ? var_slot(word_vars, Code, Process, Index, 1, cfg::VAR_SIZE) : nullptr;
    ARG(v && BitIndex >= 0 && BitIndex <= 15 && (BitValue == 0 || BitValue == 1));
    *v = (int16_t)(BitValue ? (*v | (1 << BitIndex)) : (*v & ~(1 << BitIndex)));
    OK();
}

CNDEX_API SHORT ReadVarDouble_C(SHORT UserSession, SHORT Code, SHORT Process, SHORT Index, SHORT NumVar, double* pValue, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return copy_vars(double_vars, VAR_DOUBLE, Code, Process, Index, NumVar, pValue, false, pErrClass, pErrNum);
}

CNDEX_API SHORT WriteVarDouble_C(SHORT UserSession, SHORT Code, SHORT Process, SHORT Index, SHORT NumVar, double* pValue, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    return copy_vars(double_vars, VAR_DOUBLE, Code, Process, Index, NumVar, pValue, true, pErrClass, pErrNum);
}

// Size bytes from Index; the wrapper allocates Size + 1
CNDEX_API SHORT ReadVarText_C(SHORT UserSession, SHORT Code, SHORT Process, SHORT Index, SHORT Size, uint8_t* Text, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    uint8_t* v = var_kind(Code) == VAR_TEXT ? var_slot(text_vars, Code, Process, Index, Size, cfg::TEXT_SIZE) : nullptr;
    ARG(v);
    memcpy(Text, v, Size);
    OK();
}

// Len bytes from Index: the text up to its zero byte, the rest of them zero
CNDEX_API SHORT WriteVarText_C(SHORT UserSession, SHORT Code, SHORT Process, SHORT Index, SHORT Len, const uint8_t* Text, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    uint8_t* v = var_kind(Code) == VAR_TEXT ? var_slot(text_vars, Code, Process, Index, Len, cfg::TEXT_SIZE) : nullptr;
    ARG(v);
    size_t n = strnlen((const char*)Text, Len);
    memcpy(v, Text, n);
    memset(v + n, 0, Len - n);
    OK();
}

// ****************************************
// PLC memory: MemId 1 faileable PLC, 2 user PLC, 3 clean memory
// ****************************************
static uint8_t memory[3][cfg::MEM_SIZE];

static uint8_t* memory_at(SHORT MemId, SHORT Offset, SHORT Length) {
    if (MemId < 1 || MemId > 3 || Offset < 0 || Length < 0) return nullptr;
    if (Offset + Length > cfg::MEM_SIZE) {
        record(KIND_ANOMALY, MemId, 1, "memory " + std::to_string(MemId) + " accessed past its end at offset " +
               std::to_string(Offset), Offset);
        return nullptr;
    }
    return memory[MemId - 1] + Offset;
}

CNDEX_API SHORT GRead_C(SHORT UserSession, SHORT MemId, SHORT Offset, SHORT Length, uint8_t* pBuffer, SHORT* pBufferLength, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    uint8_t* m = memory_at(MemId, Offset, Length);
    ARG(m);
    memcpy(pBuffer + Offset, m, Length);
    *pBufferLength = Length == 0 ? 0 : (SHORT)(Offset + Length);
    OK();
}

CNDEX_API SHORT GWrite_C(SHORT UserSession, SHORT MemId, SHORT Offset, SHORT Length, const uint8_t* pBuffer, SHORT* pBufferLength, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    uint8_t* m = memory_at(MemId, Offset, Length);
    ARG(m);
    memcpy(m, pBuffer + Offset, Length);
    *pBufferLength = Length == 0 ? 0 : (SHORT)(Offset + Length);
    OK();
}

// ****************************************
// I/O remap: one list per Type (0 inputs, 1 outputs)
// ****************************************
struct REMAP_DEF {
    uint8_t VarType; uint16_t PhysAddr; uint8_t PhysBit; uint16_t LogicAddr; uint8_t LogicBit; uint8_t Mode;
    uint32_t RiseTime, FallTime, Value, IOMsgId; uint8_t IOClass; uint32_t CurrPhysValue, CurrLogicValue;
};
static_assert(sizeof(REMAP_DEF) == 40, "REMAP_DEF is 40 bytes");
static std::vector<REMAP_DEF> remaps[2];

static int io_bit(int type, int addr, int bit) {
    int16_t* w = var_slot(word_vars, type == 0 ? I_CODE : O_CODE, 0, addr, 1, cfg::VAR_SIZE);
    return w ? (*w >> bit) & 1 : 0;
}

CNDEX_API SHORT ReadRemapDefinitions_C(SHORT UserSession, INT ArraySize, REMAP_DEF* pArray, INT Type, INT* pDefinitionCnt, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG((Type == 0 || Type == 1) && ArraySize >= 0);
    std::vector<REMAP_DEF>& list = remaps[Type];
    for (int i = 0; i < ArraySize && i < (int)list.size(); i++) {
        pArray[i] = list[i];
        pArray[i].CurrPhysValue = io_bit(Type, list[i].PhysAddr, list[i].PhysBit);
        pArray[i].CurrLogicValue = io_bit(Type, list[i].LogicAddr, list[i].LogicBit);
    }
    *pDefinitionCnt = (INT)list.size();
    OK();
}

// Mode 0 replaces the list, 1 appends to it
CNDEX_API SHORT WriteRemapDefinitions_C(SHORT UserSession, INT ArraySize, const REMAP_DEF* pArray, INT Type, INT Mode, INT* pErrClass, INT* pErrNum) {
    SESSION(UserSession);
    ARG((Type == 0 || Type == 1) && (Mode == 0 || Mode == 1) && ArraySize >= 0);
    for (int i = 0; i < ArraySize; i++)
        ARG(pArray[i].PhysAddr < cfg::VAR_SIZE && pArray[i].LogicAddr < cfg::VAR_SIZE && pArray[i].PhysBit < 16 && pArray[i].LogicBit < 16);
    if (Mode == 0) remaps[Type].clear();
    remaps[Type].insert(remaps[Type].end(), pArray, pArray + ArraySize);
    OK();
}
