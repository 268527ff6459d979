-- The tables of the exam database, in SQLite syntax, for the SQLite file that stands in for the Access
-- (.accdb) database. Every table and column named by the SQL of GarneTo and Croupier.
-- Yes/No columns never hold NULL, as in Access; text compares without case, as in Access.

CREATE TABLE [tblSubject] (
    [idSubject] INTEGER PRIMARY KEY AUTOINCREMENT,
    [SubjectName] TEXT COLLATE NOCASE,
    [ProportionBasicQuestions] REAL,
    [ProportionIntermediateQuestions] REAL,
    [ProportionAdvancedQuestions] REAL,
    [ProportionComplexQuestions] REAL,
    [WeightBasicQuestion] INTEGER,
    [WeightIntermediateQuestion] INTEGER,
    [WeightAdvancedQuestion] INTEGER,
    [WeightComplexQuestion] INTEGER,
    [WaitTimeBasicQuestion] INTEGER,
    [WaitTimeIntermediateQuestion] INTEGER,
    [WaitTimeAdvancedQuestion] INTEGER,
    [WaitTimeComplexQuestion] INTEGER,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblTheme] (
    [idTheme] INTEGER PRIMARY KEY AUTOINCREMENT,
    [idSubject] INTEGER,
    [ThemeName] TEXT COLLATE NOCASE,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblSubTheme] (
    [idSubTheme] INTEGER PRIMARY KEY AUTOINCREMENT,
    [idTheme] INTEGER,
    [SubthemeName] TEXT COLLATE NOCASE,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblReferenceType] (
    [idReferenceType] INTEGER PRIMARY KEY AUTOINCREMENT,
    [ReferenceTypeName] TEXT COLLATE NOCASE,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblReference] (
    [idReference] INTEGER PRIMARY KEY AUTOINCREMENT,
    [idReferenceType] INTEGER,
    [ReferenceTitle] TEXT COLLATE NOCASE,
    [Author] TEXT COLLATE NOCASE,
    [Publisher] TEXT COLLATE NOCASE,
    [PublisherDate] TEXT COLLATE NOCASE,
    [Comment] TEXT COLLATE NOCASE,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblQuestion] (
    [idQuestion] INTEGER PRIMARY KEY AUTOINCREMENT,
    [idReference] INTEGER,
    [idTheme] INTEGER,
    [idSubTheme] INTEGER,
    [QuestionText] TEXT COLLATE NOCASE,
    [QuestionDetailText] TEXT COLLATE NOCASE,
    [QuestionExplanation] TEXT COLLATE NOCASE,
    [QuestionFormatType] INTEGER,
    [IncludesVideo] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [IncludesAudio] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [IncludesImage] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [Media] TEXT COLLATE NOCASE,
    [Origin] INTEGER,
    [ComplexityLevel] INTEGER,
    [ObligatedInclusion] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [QuestionTime] INTEGER
);

CREATE TABLE [tblAnswer] (
    [idAnswer] INTEGER PRIMARY KEY AUTOINCREMENT,
    [idQuestion] INTEGER,
    [AnswerText] TEXT COLLATE NOCASE,
    [CorrectAnswer] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [IncludesVideo] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [IncludesAudio] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [IncludesImage] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [PairUnion] INTEGER,
    [Sequence] INTEGER,
    [AnswerImage] TEXT COLLATE NOCASE,
    [AnswerVideo] TEXT COLLATE NOCASE,
    [AnswerAudio] TEXT COLLATE NOCASE
);

CREATE TABLE [tblReading] (
    [idReading] INTEGER PRIMARY KEY AUTOINCREMENT,
    [Reading] TEXT COLLATE NOCASE,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblReading_Question] (
    [idReading] INTEGER,
    [idQuestion] INTEGER
);

CREATE TABLE [tblSchool] (
    [idSchool] INTEGER PRIMARY KEY AUTOINCREMENT,
    [SchoolName] TEXT COLLATE NOCASE,
    [Address] TEXT COLLATE NOCASE,
    [Address2] TEXT COLLATE NOCASE,
    [City] TEXT COLLATE NOCASE,
    [State] TEXT COLLATE NOCASE,
    [PostCode] TEXT COLLATE NOCASE,
    [Slogan] TEXT COLLATE NOCASE,
    [Telephone] TEXT COLLATE NOCASE,
    [Fax] TEXT COLLATE NOCASE,
    [Email] TEXT COLLATE NOCASE,
    [WebSite] TEXT COLLATE NOCASE,
    [Logo] TEXT COLLATE NOCASE,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblInstructor] (
    [idInstructor] INTEGER PRIMARY KEY AUTOINCREMENT,
    [Name] TEXT COLLATE NOCASE,
    [FatherSurname] TEXT COLLATE NOCASE,
    [MotherSurname] TEXT COLLATE NOCASE,
    [Prefix] TEXT COLLATE NOCASE,
    [Postfix] TEXT COLLATE NOCASE,
    [Login] TEXT COLLATE NOCASE,
    [Password] TEXT COLLATE NOCASE,
    [RegistrationEmail] TEXT COLLATE NOCASE,
    [ActivationCode] TEXT COLLATE NOCASE,
    [SerialNumber] TEXT COLLATE NOCASE,
    [Licence] TEXT COLLATE NOCASE,
    [PasswordAdmin] TEXT COLLATE NOCASE,
    [EmailInstructor] TEXT COLLATE NOCASE,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblInstructor_School] (
    [idInstructor] INTEGER,
    [idSchool] INTEGER
);

CREATE TABLE [tblOwners] (
    [OwnerKey] INTEGER,
    [Name] TEXT COLLATE NOCASE,
    [Visible] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblAppointments] (
    [OwnerKey] INTEGER
);

CREATE TABLE [tblStudent] (
    [idStudent] INTEGER PRIMARY KEY AUTOINCREMENT,
    [Name] TEXT COLLATE NOCASE,
    [FatherSurname] TEXT COLLATE NOCASE,
    [MotherSurname] TEXT COLLATE NOCASE,
    [AlumnControlNumber] INTEGER,
    [Gender] INTEGER,
    [Email] TEXT COLLATE NOCASE,
    [Telephone] TEXT COLLATE NOCASE,
    [Cellphone] TEXT COLLATE NOCASE,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblClass] (
    [idClass] INTEGER PRIMARY KEY AUTOINCREMENT,
    [idSubject] INTEGER,
    [idSchool] INTEGER,
    [idInstructor] INTEGER,
    [ClassName] TEXT COLLATE NOCASE,
    [StartDate] DATETIME,
    [EndDate] DATETIME,
    [Location] TEXT COLLATE NOCASE,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblEvaluationCategory] (
    [IdEvaluationCategory] INTEGER PRIMARY KEY AUTOINCREMENT,
    [Description] TEXT COLLATE NOCASE,
    [TAG] TEXT COLLATE NOCASE,
    [Language] INTEGER,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0
);

CREATE TABLE [tblClass_EvaluationCategory] (
    [IdClass_EvaluationCategory] INTEGER PRIMARY KEY AUTOINCREMENT,
    [IdClass] INTEGER,
    [IdEvaluationCategory] INTEGER,
    [Number] INTEGER,
    [Process] INTEGER,
    [Weight] REAL
);

CREATE TABLE [tblClass_Student] (
    [idClass_EvaluationCategory] INTEGER,
    [idClass] INTEGER,
    [idStudent] INTEGER,
    [idEvaluationCategory] INTEGER,
    [TAG] TEXT COLLATE NOCASE,
    [Weight] REAL
);

CREATE TABLE [tblColumnOrder] (
    [ColumnNumber] INTEGER,
    [TAG] TEXT COLLATE NOCASE,
    [IdClass] INTEGER
);

CREATE TABLE [tblExam] (
    [IdExam] INTEGER PRIMARY KEY AUTOINCREMENT,
    [idClass] INTEGER,
    [idStudent] INTEGER,
    [EvaluationFormatType] INTEGER,
    [ExamTitle] TEXT COLLATE NOCASE,
    [GenerationDate] DATETIME,
    [ApplyDate] DATETIME,
    [ValidStartTime] DATETIME,
    [ValidEndTime] DATETIME,
    [StartTime] DATETIME,
    [EndTime] DATETIME,
    [ExamGenerationType] INTEGER,
    [ExamFormatType] INTEGER,
    [TimeLimitType] INTEGER,
    [TimeLimit] INTEGER,
    [Origin] INTEGER,
    [KeyWord] TEXT COLLATE NOCASE,
    [TAG] TEXT COLLATE NOCASE,
    [SeeFinalEvaluation] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [OnTheNet] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [Answered] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [OutOfUse] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [ReturnQuestion] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [ExamWelcomeMessage] TEXT COLLATE NOCASE,
    [ExamEndingMessage] TEXT COLLATE NOCASE,
    [ExamWelcomeMessage2] TEXT COLLATE NOCASE,
    [QuizTemplate] TEXT COLLATE NOCASE,
    [Dummy03] REAL
);

CREATE TABLE [tblExam_Question] (
    [idExam] INTEGER,
    [idQuestion] INTEGER,
    [Weight] REAL,
    [StudentsAnswer] TEXT COLLATE NOCASE,
    [AnswerScore] REAL,
    [QuestionOrderNumber] INTEGER
);

CREATE TABLE [tblHistoryExam] (
    [idExam] INTEGER,
    [idSchool] INTEGER,
    [idClass] INTEGER,
    [idStudent] INTEGER,
    [TAG] TEXT COLLATE NOCASE,
    [EvaluationFormatType] INTEGER,
    [ExamTitle] TEXT COLLATE NOCASE,
    [GenerationDate] DATETIME,
    [ApplyDate] DATETIME,
    [ValidStartTime] DATETIME,
    [ValidEndTime] DATETIME,
    [StartTime] DATETIME,
    [EndTime] DATETIME,
    [ExamGenerationType] INTEGER,
    [ExamFormatType] INTEGER,
    [TimeLimitType] INTEGER,
    [TimeLimit] INTEGER,
    [Origin] INTEGER,
    [KeyWord] TEXT COLLATE NOCASE,
    [SeeFinalEvaluation] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [OnTheNet] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [Answered] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [ExamWelcomeMessage] TEXT COLLATE NOCASE,
    [ExamWelcomeMessage2] TEXT COLLATE NOCASE,
    [ExamEndingMessage] TEXT COLLATE NOCASE,
    [QuizTemplate] TEXT COLLATE NOCASE,
    [Subject] TEXT COLLATE NOCASE,
    [Theme] TEXT COLLATE NOCASE,
    [StudentName] TEXT COLLATE NOCASE,
    [StudentControlNumber] TEXT COLLATE NOCASE,
    [StudentEmail] TEXT COLLATE NOCASE,
    [SchoolName] TEXT COLLATE NOCASE,
    [InstructorName] TEXT COLLATE NOCASE,
    [InstructionsTrueFalse] TEXT COLLATE NOCASE,
    [InstructionsYesNo] TEXT COLLATE NOCASE,
    [InstructionsMch1] TEXT COLLATE NOCASE,
    [InstructionsMchN] TEXT COLLATE NOCASE,
    [InstructionsOpen] TEXT COLLATE NOCASE,
    [InstructionsEssay] TEXT COLLATE NOCASE,
    [InstructionsComplete] TEXT COLLATE NOCASE,
    [InstructionsMatching] TEXT COLLATE NOCASE,
    [InstructionsSequence] TEXT COLLATE NOCASE,
    [InstructionsUnderstanding] TEXT COLLATE NOCASE,
    [InstructionsOpenFormula] TEXT COLLATE NOCASE,
    [InstructionsMchFormula] TEXT COLLATE NOCASE,
    [Dummy03] REAL
);

CREATE TABLE [tblHistoryExam_Question] (
    [idExam] INTEGER,
    [idQuestion] INTEGER,
    [Weight] REAL,
    [StudentsAnswer] TEXT COLLATE NOCASE,
    [AnswerScore] REAL,
    [QuestionOrderNumber] INTEGER
);

CREATE TABLE [tblHistoryQuestion] (
    [idExam] INTEGER,
    [idQuestion] INTEGER,
    [idReference] INTEGER,
    [idTheme] INTEGER,
    [idSubTheme] INTEGER,
    [QuestionText] TEXT COLLATE NOCASE,
    [QuestionDetailText] TEXT COLLATE NOCASE,
    [QuestionExplanation] TEXT COLLATE NOCASE,
    [QuestionFormatType] INTEGER,
    [IncludesVideo] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [IncludesAudio] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [IncludesImage] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [Media] TEXT COLLATE NOCASE,
    [Origin] INTEGER,
    [ComplexityLevel] INTEGER,
    [ObligatedInclusion] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [QuestionTime] INTEGER
);

CREATE TABLE [tblHistoryAnswer] (
    [idExam] INTEGER,
    [idAnswer] INTEGER,
    [idQuestion] INTEGER,
    [AnswerText] TEXT COLLATE NOCASE,
    [CorrectAnswer] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [IncludesVideo] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [IncludesAudio] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [IncludesImage] BIT NOT NULL ON CONFLICT REPLACE DEFAULT 0,
    [AnswerImage] TEXT COLLATE NOCASE,
    [AnswerVideo] TEXT COLLATE NOCASE,
    [AnswerAudio] TEXT COLLATE NOCASE,
    [PairUnion] INTEGER,
    [Sequence] INTEGER
);

CREATE TABLE [tblHistoryReading_Question] (
    [idExam] INTEGER,
    [idReading] INTEGER,
    [idQuestion] INTEGER
);

CREATE TABLE [tblGeneralParameters] (
    [Language] INTEGER PRIMARY KEY,
    [ProportionBasicQuestions] REAL,
    [ProportionIntermediateQuestions] REAL,
    [ProportionAdvancedQuestions] REAL,
    [ProportionComplexQuestions] REAL
);
