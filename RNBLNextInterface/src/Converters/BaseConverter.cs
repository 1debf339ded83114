/*
 * Declares the one-way Convert contract that every converter here overrides.
 */
using Element.Common.Models;


namespace RNBLNext.Interface.Converters {
    public abstract class BaseConverter<TFrom, TTo> {

        public abstract TTo Convert(TFrom entityFrom);
    }
}
