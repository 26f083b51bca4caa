using System;
using System.Runtime.Serialization;

namespace dalviVo
{
    /// <summary>
    /// The user's choice is nullable, so null means nothing has been chosen yet; only ValUser is
    /// serialized.
    /// </summary>
    [DataContract(IsReference = true)]
    public abstract class EnumValueProp<T>
        where T : struct, Enum
        //se la proprietà è un enum una riga la rapprenset un enum e basta e il val user resta un campo che l'utente può selezionare obbligatoriamente quando sceglie il tipo di dispositivo o controllore
    {
        [DataMember]
        public T? ValUser { get; set; }
    }
}
